' Builds a parametric equipment symbol whose shapes and ports are all sized from eleven length
' inputs. ConstructOutputs draws bolts, conduits, boxes, mounts and trapezoidal prisms into the
' physical aspect. Every shape is made in a local frame, then moved into place by a matrix from
' GetTransformationMatrix (translation plus Euler angles). EvaluateAssembly creates or refreshes
' one datum point and six cable ports. Each cable port recomputes the same conduit placement used
' for the drawn conduits and multiplies it by the equipment matrix. EvaluateAssembly must store
' the occurrence in _equipment before any port helper runs, because those helpers read its part
' number and matrix.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
#End Region

''' <summary>
''' The set of named outputs written by ConstructOutputs depends on the inputs, because most parts
''' are assigned only when their size guard is positive. Up to thirty-one named shapes go into
''' SimplePhysical, plus the six cable ports and one datum declared as assembly outputs.
''' </summary>
<CacheOption(4), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EBMXD : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

#Region "Private Members"

    ''' <summary>
    ''' Holds the occurrence cast to Equipment, assigned at the start of each EvaluateAssembly call.
    ''' The CreateCablePortN and EvaluateCablePortN helpers read its Part.PartNumber and Matrix, so
    ''' they are only valid after that assignment.
    ''' </summary>
    Dim _equipment As Equipment

#End Region

#Region "Inputs"
    ''' <summary>
    ''' Input indices run from 1 to 12 in declaration order. The eleven InputDouble lengths are read
    ''' through .Value everywhere below, so every size and offset in the geometry and in the port
    ''' placements comes from these values or fixed fractions of them.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    'Modeling Parameters for Junction Box
    <InputDouble(2, "DimA", "A", 0.561594)> Public DimA As InputDouble    ' Height of enclosure 22.11inch(0.561594m)
    <InputDouble(3, "DimB", "B", 0.405892)> Public DimB As InputDouble    ' Width of enclosure 15.98inch(0.405892m)
    <InputDouble(4, "DimC", "C", 0.458216)> Public DimC As InputDouble    ' Height of Trapdoor 18.04inch(0.458216m)
    <InputDouble(5, "DimControlDia", "Control Conduit Diameter", 0.0254)> Public DimControlDia As InputDouble    ' Nominal Size of Control Conduit 1inch(0.0254m)
    <InputDouble(6, "DimD", "D", 0.326644)> Public DimD As InputDouble    ' Depth of enclosure 12.86inch(0.326644m)
    <InputDouble(7, "DimDrainDia", "Breather/Drain Diameter", 0.0127)> Public DimDrainDia As InputDouble    ' Nominal Size of Drain Fitting 0.5inch(0.0127m)
    <InputDouble(8, "DimE", "E", 0.435102)> Public DimE As InputDouble    ' Height of opening 17.13inch(0.435102m)
    <InputDouble(9, "DimF", "F", 0.1524)> Public DimF As InputDouble    ' Center to center distance of brackets 6inch(0.1524m)
    <InputDouble(10, "DimG", "G", 0.0508)> Public DimG As InputDouble    ' Nominal Size of Control Conduit 2inch(0.0508m)
    <InputDouble(11, "DimJ", "J", 0.079248)> Public DimJ As InputDouble    ' horizontal distance of control conduits 3.12inch(0.079248m)
    <InputDouble(12, "DimK", "K", 0.076454)> Public DimK As InputDouble    ' vertical distance of control conduits 3.01inch(0.076454m)

#End Region

#Region "Outputs"

    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Optional)> Public DatumPoint1 As AssemblyOutput 'DatumPoint1 for establishing center of gravity of equipment assembly member part.
    ''' <summary>
    ''' CablePort1 to CablePort6 are filled by the matching CreateCablePortN function. Each port
    ''' gets the constructor index equal to its number, so output order and port index agree.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CadDefault)> Public CablePort1 As AssemblyOutput    ' Location of the cableport1
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CadDefault)> Public CablePort2 As AssemblyOutput    ' Location of the cableport2
    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CadDefault)> Public CablePort3 As AssemblyOutput    ' Location of the cableport3
    <AssemblyOutput(5, "CablePort4"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CadDefault)> Public CablePort4 As AssemblyOutput    ' Location of the cableport4
    <AssemblyOutput(6, "CablePort5"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CadDefault)> Public CablePort5 As AssemblyOutput    ' Location of the cableport5
    <AssemblyOutput(7, "CablePort6"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CadDefault)> Public CablePort6 As AssemblyOutput    ' Location of the cableport6

    ''' <summary>
    ''' Every shape built in ConstructOutputs is stored in this aspect's Outputs, keyed by a fixed
    ''' name such as "ClampBolt1" or "Mount3Box2".
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

#End Region

#Region "Construct Outputs"

    ''' <summary>
    ''' Turns a translation and three Euler angles (X roll, Y pitch, Z yaw, in radians) into a 4x4
    ''' placement matrix. It goes through a unit quaternion rather than multiplying three axis
    ''' rotations. There is no As clause, so the result is typed Object; ConstructOutputs assigns it
    ''' straight to Matrix4X4 variables, and the port evaluators CType it back.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim transformationMatrix As Matrix4X4

        Dim sPitch As Double, cPitch As Double
        Dim sYaw As Double, cYaw As Double
        Dim sRoll As Double, cRoll As Double
        ' Each angle is halved because the quaternion components use sine and cosine of half the
        ' rotation. For example, a pitch of π/2 gives sPitch = cPitch = 0.7071.
        sPitch = System.Math.Sin(eulerAngles.Y / 2.0)
        cPitch = System.Math.Cos(eulerAngles.Y / 2.0)
        sYaw = System.Math.Sin(eulerAngles.Z / 2.0)
        cYaw = System.Math.Cos(eulerAngles.Z / 2.0)
        sRoll = System.Math.Sin(eulerAngles.X / 2.0)
        cRoll = System.Math.Cos(eulerAngles.X / 2.0)
        Dim cPitchXcYaw As Double, sPitchXsYaw As Double
        cPitchXcYaw = cPitch * cYaw
        sPitchXsYaw = sPitch * sYaw
        Dim x, y, z, w As Double
        ' The quaternion is built from the three half-angle pairs, for an X-then-Y-then-Z angle
        ' set. Its components satisfy x² + y² + z² + w² = 1, so the rotation block written below
        ' is orthonormal with no scaling.
        x = sRoll * cPitchXcYaw - cRoll * sPitchXsYaw
        y = cRoll * sPitch * cYaw + sRoll * cPitch * sYaw
        z = cRoll * cPitch * sYaw - sRoll * sPitch * cYaw
        w = cRoll * cPitchXcYaw + sRoll * sPitchXsYaw
        ' The upper 3x3 block is the standard quaternion-to-rotation formula, spread over indices
        ' 0–2, 4–6 and 8–10; indices 3, 7 and 11 are zero. Traced for rotation (0, π/2, 0): x = z
        ' = 0 and y = w = 0.7071, so indices 0–2 become (0, 0, -1), indices 4–6 become (0, 1, 0),
        ' and indices 8–10 become (1, 0, 0). For (0, 0, -π/2), z = -0.7071 and w = 0.7071, so
        ' indices 0–2 become (0, -1, 0). For (0, π, 0), y = 1 and w = 0, so indices 0–2 become
        ' (-1, 0, 0).
        transformationMatrix = New Matrix4X4()
        transformationMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        transformationMatrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        transformationMatrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        transformationMatrix.SetIndexValue(3, 0)
        transformationMatrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        transformationMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        transformationMatrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        transformationMatrix.SetIndexValue(7, 0)
        transformationMatrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        transformationMatrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        transformationMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        transformationMatrix.SetIndexValue(11, 0)
        ' Indices 12–14 carry the translation unchanged and index 15 is 1, so a zero angle vector
        ' yields a pure translation. A zero translation as well yields the identity.
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)

        ' The result is assigned through the function name rather than a Return statement; the
        ' effect is the same.
        GetTransformationMatrix = transformationMatrix
    End Function

    ''' <summary>
    ''' Draws the whole physical body in a fixed sequence. The groups are clamp bolts, clamp boxes,
    ''' conduits, enclosure boxes, a truncated prism, four mounts of three boxes each, a switch
    ''' cylinder and a switch prism. Each part follows the same steps: build a local translation and
    ''' rotation, combine it with a group matrix, reset the helper, create the primitive at the
    ''' local origin, Transform it, then store it by name. The conditions test only a single length
    ''' expression, usually the extrusion or cylinder length, so a part is omitted rather than built
    ''' with zero or negative size.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' A single SymbolGeometryHelper is reused for every cylinder and trapezoid. Its active
            ' matrix is reset before each use, so nothing carries over from the previous part.
            Dim symbolHelper = New SymbolGeometryHelper()

            Dim transformationMatrixRadial As Matrix4X4

            Dim transformationMatrixBody, transformationMatrixOpening, transformationMatrixControlConduit As Matrix4X4
            Dim transformationMatrixEnclosureBox As Matrix4X4
            Dim transformationMatrixSwitch As Matrix4X4
            Dim translationBody As Vector, rotationBody As Vector
            Dim translationRadial As Vector, rotationRadial As Vector
            Dim translationOpening As Vector, rotationOpening As Vector
            Dim translationControlConduit As Vector, rotationControlConduit As Vector
            Dim translationEnclosureBox As Vector, rotationEnclosureBox As Vector
            Dim translationSwitch As Vector, rotationSwitch As Vector

            Dim geom3d As Ingr.SP3D.Common.Middle.Geometry3d


            ' Zero translation and zero rotation make transformationMatrixBody the identity. The
            ' products with it below therefore leave each radial matrix unchanged. Changing
            ' translationBody or rotationBody would move all four clamp bolts and clamp boxes
            ' together.
            translationBody = New Vector(0, 0, 0)
            rotationBody = New Vector(0, 0, 0)
            transformationMatrixBody = GetTransformationMatrix(translationBody, rotationBody)

            ' The bolt length is DimA, so the guard drops the bolt when DimA is zero or negative.
            ' With the defaults the bolt is 0.561594 long and is placed at x = -0.163322, z =
            ' 0.280797, turned by π/2 about Y.
            If DimA.Value > 0 Then
                '------------------------------------
                ' Construct the Clamp Bolt1
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.5, 0, DimA.Value * 0.5)
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)


                ' Order matters: the group matrix is on the left and the part's own placement on
                ' the right. Every part in this method uses the same form, so the group matrix
                ' acts after the part's local placement.
                transformationMatrixRadial = transformationMatrixBody * transformationMatrixRadial
                ' A fresh Matrix4X4 is set as the active matrix, so the cylinder is created in the
                ' helper's local frame. Its final position then comes only from the Transform call
                ' that follows.
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is DimD × 0.15 / 4. With the default DimD of 0.326644 that gives
                ' 0.01224915, a quarter of the 0.15 × DimD strip used by the enclosure box 2
                ' depth.
                geom3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimD.Value * 0.15 / 2.0 / 2.0, DimA.Value)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("ClampBolt1") = geom3d

            End If

            ' Second bolt, DimB long, guarded on DimB > 0. It sits at half the depth back in x and
            ' at y = DimB / 2 (0.202946 with defaults), and is turned -π/2 about Z instead of
            ' about Y.
            If DimB.Value > 0 Then
                '------------------------------------
                ' Construct the Clamp Bolt2
                '------------------------------------
                translationRadial = New Vector(-DimD.Value / 2.0, DimB.Value / 2.0, 0)
                ' A rotation of -π/2 about Z sends the first row of the local rotation to (0, -1,
                ' 0), as traced in GetTransformationMatrix. The cylinder therefore runs along the
                ' Y direction, matching a length of DimB.
                rotationRadial = New Vector(0, 0, -Math.PI / 2)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)


                transformationMatrixRadial = transformationMatrixBody * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimD.Value * 0.15 / 2.0 / 2.0, DimB.Value)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("ClampBolt2") = geom3d

            End If

            ' The guard expression is also the extrusion length of the box: (DimA × 0.9 − DimE) /
            ' 2 + DimA × 0.025. Defaults give (0.5054346 − 0.435102) / 2 + 0.01403985 =
            ' 0.04920615. If DimE grows past roughly DimA × 0.95, the value drops to zero or below
            ' and the box is skipped.
            If ((DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.025) > 0 Then
                '------------------------------------
                ' Construct the Clamp Box1
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.525, 0, DimA.Value / 2.0 - DimA.Value * 0.025)
                ' The box is pushed to x = -DimD × 0.525 and z = DimA / 2 − DimA × 0.025
                ' (0.26675715 with defaults). It is turned π/2 about Y, so its +X extrusion is
                ' redirected.
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixBody * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                ' The profile is a closed rectangle in the local X = 0 plane. It has five points
                ' because the last repeats the first. Defaults give a half-width of DimB × 0.3 =
                ' 0.1217676 and a half-height of DimD × 0.125 = 0.0408305.
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, -DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -DimD.Value * 0.25 / 2.0))


                ' The rectangle is swept along local +X by the same length the guard tested. The
                ' sign check therefore also keeps the extrusion length positive.
                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.025, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("ClampBox1") = geom3d

            End If


            ' Mirror of Clamp Box 1 about z = 0. The z offset is negated and the rotation is -π/2
            ' about Y instead of +π/2, so the extrusion points the opposite way. The guard and the
            ' length are identical.
            If ((DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.025) > 0 Then
                '------------------------------------
                ' Construct the Clamp Box2
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.525, 0, -DimA.Value / 2.0 + DimA.Value * 0.025)
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixBody * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, -DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, DimD.Value * 0.25 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -DimD.Value * 0.25 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.025, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("ClampBox2") = geom3d

            End If

            ' This pair uses DimA × 0.03 instead of 0.025 in both guard and length. Defaults give
            ' 0.0351663 + 0.01684782 = 0.05201412. The pair sits at y = ±(DimB / 2 − DimB × 0.025)
            ' instead of at the top and bottom.
            If ((DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.03) > 0 Then
                '------------------------------------
                ' Construct the Clamp Box3
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.525, -DimB.Value / 2.0 + DimB.Value * 0.025, 0)
                ' A rotation of +π/2 about Z turns the +X extrusion toward ±Y. The profile swaps
                ' roles: DimD × 0.125 along the first axis and DimA × 0.2 along the second
                ' (0.1123188 with defaults).
                rotationRadial = New Vector(0, 0, Math.PI / 2)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixBody * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -DimD.Value * 0.25 / 2.0, -DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, DimD.Value * 0.25 / 2.0, -DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, DimD.Value * 0.25 / 2.0, DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, -DimD.Value * 0.25 / 2.0, DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, -DimD.Value * 0.25 / 2.0, -DimA.Value * 0.4 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.03, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("ClampBox3") = geom3d

            End If

            ' Mirror of Clamp Box 3 across y = 0. The y offset and the Z rotation both change
            ' sign; the profile and length match.
            If ((DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.03) > 0 Then
                '------------------------------------
                ' Construct the Clamp Box4
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.525, DimB.Value / 2.0 - DimB.Value * 0.025, 0)
                rotationRadial = New Vector(0, 0, -Math.PI / 2)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixBody * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -DimD.Value * 0.25 / 2.0, -DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, DimD.Value * 0.25 / 2.0, -DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, DimD.Value * 0.25 / 2.0, DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, -DimD.Value * 0.25 / 2.0, DimA.Value * 0.4 / 2.0))
                controlPointCollection.Add(New Position(0, -DimD.Value * 0.25 / 2.0, -DimA.Value * 0.4 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.03, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("ClampBox4") = geom3d

            End If

            ' Identity group matrix for the three conduits, built the same way as
            ' transformationMatrixBody. It leaves each conduit matrix unchanged.
            translationOpening = New Vector(0, 0, 0)
            rotationOpening = New Vector(0, 0, 0)
            transformationMatrixOpening = GetTransformationMatrix(translationOpening, rotationOpening)

            ' All three conduit cylinders are DimE long and centred at z = DimE / 2, turned π/2
            ' about Y. They are guarded on DimE > 0, and the cable ports reuse the same offsets.
            ' Conduit 1 is at x = -DimK, y = 0 (defaults: -0.076454, 0, 0.217551).
            If DimE.Value > 0 Then
                '------------------------------------
                ' Construct the Control Conduit1
                '------------------------------------
                translationControlConduit = New Vector(-DimK.Value, 0, DimE.Value / 2.0)
                rotationControlConduit = New Vector(0, Math.PI / 2, 0)
                transformationMatrixControlConduit = GetTransformationMatrix(translationControlConduit, rotationControlConduit)


                transformationMatrixControlConduit = transformationMatrixOpening * transformationMatrixControlConduit
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                ' Radius is half of DimG (0.0254 with defaults). Conduit 2 uses DimControlDia and
                ' conduit 3 uses DimDrainDia instead.
                geom3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2.0, DimE.Value)
                geom3d.Transform(transformationMatrixControlConduit)
                SimplePhysical.Outputs("ControlConduit1") = geom3d

            End If

            ' Same as conduit 1 but shifted by DimJ in y (0.079248 with defaults). It matches the
            ' translation in EvaluateCablePort2.
            If DimE.Value > 0 Then
                '------------------------------------
                ' Construct the Control Conduit2
                '------------------------------------
                translationControlConduit = New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2.0)
                rotationControlConduit = New Vector(0, Math.PI / 2, 0)
                transformationMatrixControlConduit = GetTransformationMatrix(translationControlConduit, rotationControlConduit)


                transformationMatrixControlConduit = transformationMatrixOpening * transformationMatrixControlConduit
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius comes from DimControlDia / 2, which is 0.0127 with defaults.
                geom3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimControlDia.Value / 2.0, DimE.Value)
                geom3d.Transform(transformationMatrixControlConduit)
                SimplePhysical.Outputs("ControlConduit2") = geom3d

            End If

            ' Shifted -DimJ in y and set further back to x = -DimK × 4 / 3 (-0.1019387 with
            ' defaults). This matches EvaluateCablePort3.
            If DimE.Value > 0 Then
                '------------------------------------
                ' Construct the Control Conduit3
                '------------------------------------
                translationControlConduit = New Vector(-DimK.Value - DimK.Value / 3.0, -DimJ.Value, DimE.Value / 2.0)
                rotationControlConduit = New Vector(0, Math.PI / 2, 0)
                transformationMatrixControlConduit = GetTransformationMatrix(translationControlConduit, rotationControlConduit)


                transformationMatrixControlConduit = transformationMatrixOpening * transformationMatrixControlConduit
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is DimDrainDia / 2, which is 0.00635 with defaults.
                geom3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimDrainDia.Value / 2.0, DimE.Value)
                geom3d.Transform(transformationMatrixControlConduit)
                SimplePhysical.Outputs("ControlConduit3") = geom3d

            End If

            ' Identity group matrix shared by enclosure boxes 1 to 5 and the truncated prism.
            translationEnclosureBox = New Vector(0, 0, 0)
            rotationEnclosureBox = New Vector(0, 0, 0)
            transformationMatrixEnclosureBox = GetTransformationMatrix(translationEnclosureBox, rotationEnclosureBox)

            '---------------------------------------------
            ' Construct the EnclosureBox1
            '---------------------------------------------
            If DimD.Value * 0.4 > 0 Then
                '------------------------------------
                ' Construct the Enclosure Box 1
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.05, 0, 0)
                ' A rotation of π about Y gives local indices 0–2 of (-1, 0, 0). The +X extrusion
                ' therefore runs toward -X from x = -DimD × 0.05 (-0.0163322 with defaults). The
                ' guard DimD × 0.4 > 0 reduces to DimD > 0.
                rotationRadial = New Vector(0, Math.PI, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixEnclosureBox * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                ' The profile height is DimE − (DimC − DimE) = 2 × DimE − DimC. Defaults give
                ' 0.870204 − 0.458216 = 0.411988, so the half-height is 0.205994. If DimC reaches
                ' 2 × DimE, the rectangle collapses, and no guard checks this.
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -(DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, -(DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, (DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, (DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -(DimE.Value - (DimC.Value - DimE.Value)) / 2.0))


                ' Extruded DimD × 0.4, which is 0.1306576 with defaults.
                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimD.Value * 0.4, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("EnclosureBox1") = geom3d

            End If

            '---------------------------------------------
            ' Construct the EnclosureBox2
            '---------------------------------------------
            If DimD.Value * 0.15 > 0 Then
                '------------------------------------
                ' Construct the Enclosure Box 2
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.45, 0, 0)
                ' Box 2 is placed at x = -DimD × 0.45 (-0.1469898 with defaults) and flipped π
                ' about Y. Its depth is DimD × 0.15 = 0.0489966.
                rotationRadial = New Vector(0, Math.PI, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixEnclosureBox * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                ' This is the largest profile: half-width DimB × 0.4 = 0.1623568 and half-height
                ' DimA × 0.45 = 0.2527173 with defaults.
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.8 / 2.0, -DimA.Value * 0.9 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.8 / 2.0, -DimA.Value * 0.9 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.8 / 2.0, DimA.Value * 0.9 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.8 / 2.0, DimA.Value * 0.9 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.8 / 2.0, -DimA.Value * 0.9 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimD.Value * 0.15, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("EnclosureBox2") = geom3d

            End If

            '---------------------------------------------
            ' Construct the EnclosureBox3
            '---------------------------------------------
            If DimD.Value * 0.2 > 0 Then
                '------------------------------------
                ' Construct the Enclosure Box 3
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.6, 0, 0)
                ' Box 3 repeats box 1's profile, deeper back at x = -DimD × 0.6 (-0.1959864 with
                ' defaults). It extends a further DimD × 0.2 = 0.0653288.
                rotationRadial = New Vector(0, Math.PI, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixEnclosureBox * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -(DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, -(DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.6 / 2.0, (DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, (DimE.Value - (DimC.Value - DimE.Value)) / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.6 / 2.0, -(DimE.Value - (DimC.Value - DimE.Value)) / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimD.Value * 0.2, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("EnclosureBox3") = geom3d

            End If

            '---------------------------------------------
            ' Construct the EnclosureBox4
            '---------------------------------------------
            If DimA.Value * 0.1 > 0 Then
                '------------------------------------
                ' Construct the Enclosure Box 4
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.15 / 2.0 - DimD.Value * 0.45, DimB.Value * 0.025 / 2.0 + DimB.Value * 0.8 / 2.0, DimA.Value / 2.0 - DimA.Value * 0.025 - ((DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.025))
                ' The translation above simplifies. x is -DimD × 0.525, y is DimB × 0.4125
                ' (0.1674305 with defaults), and z is DimA × (0.5 − 0.025 − 0.45 − 0.025) + DimE /
                ' 2, which is exactly DimE / 2 (0.217551). This thin box therefore sits at the
                ' same height as the top of the conduits whatever DimA is.
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixEnclosureBox * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                ' A narrow profile: half-width DimB × 0.0125 (0.00507365 with defaults) and
                ' half-height DimD × 0.075 (0.0244983).
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.05 / 2.0 / 2.0, -DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.05 / 2.0 / 2.0, -DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.05 / 2.0 / 2.0, DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.05 / 2.0 / 2.0, DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.05 / 2.0 / 2.0, -DimD.Value * 0.15 / 2.0))


                ' Extruded DimA × 0.1, which is 0.0561594 with defaults. The guard DimA × 0.1 > 0
                ' reduces to DimA > 0.
                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimA.Value * 0.1, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("EnclosureBox4") = geom3d

            End If

            '---------------------------------------------
            ' Construct the EnclosureBox5
            '---------------------------------------------
            If DimA.Value * 0.1 > 0 Then
                '------------------------------------
                ' Construct the Enclosure Box 5
                '------------------------------------
                translationRadial = New Vector(-DimD.Value * 0.15 / 2.0 - DimD.Value * 0.45, DimB.Value * 0.025 / 2.0 + DimB.Value * 0.8 / 2.0, -DimA.Value / 2.0 + DimA.Value * 0.025 + (DimA.Value * 0.9 - DimE.Value) / 2.0 + DimA.Value * 0.025)
                ' Box 5's z works out to exactly -DimE / 2, the mirror of box 4's DimE / 2. With
                ' the -π/2 rotation about Y its extrusion runs opposite to box 4's.
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixEnclosureBox * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.05 / 2.0 / 2.0, -DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.05 / 2.0 / 2.0, -DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, DimB.Value * 0.05 / 2.0 / 2.0, DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.05 / 2.0 / 2.0, DimD.Value * 0.15 / 2.0))
                controlPointCollection.Add(New Position(0, -DimB.Value * 0.05 / 2.0 / 2.0, -DimD.Value * 0.15 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimA.Value * 0.1, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("EnclosureBox5") = geom3d

            End If

            '------------------------------------
            ' Construct the TruncatedRectangularPrism 1
            '------------------------------------
            translationRadial = New Vector(-DimD.Value * 0.8, 0, 0)
            ' This part has no size guard, so TruncatedRectangularPrism1 is written on every call.
            ' Its frame is at x = -DimD × 0.8 (-0.2613152 with defaults) and flipped π about Y
            ' like the enclosure boxes.
            rotationRadial = New Vector(0, Math.PI, 0)
            transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

            transformationMatrixRadial = transformationMatrixEnclosureBox * transformationMatrixRadial

            symbolHelper.SetActiveMatrix(New Matrix4X4())
            ' The two size pairs are DimB × 0.6 by 2 × DimE − DimC, and DimB × 0.5 by 95% of that
            ' height. The last length is DimD × 0.05. Defaults give 0.2435352 × 0.411988, 0.202946
            ' × 0.3913886, and 0.0163322.
            geom3d = symbolHelper.CreateTrapezoid(OccurrenceConnection, DimB.Value * 0.6, DimE.Value - (DimC.Value - DimE.Value), DimB.Value * 0.5, (DimE.Value - (DimC.Value - DimE.Value)) * 0.95, DimD.Value * 0.05, True)

            Dim rotationMatrixRadial As Matrix4X4
            ' A fixed permutation matrix: each row and column holds a single 1, so it reorders
            ' axes without scaling or moving. The trailing True is passed to the Matrix4X4
            ' constructor alongside the array.
            rotationMatrixRadial = New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)

            ' The permutation is the right-hand factor, so it acts in the trapezoid's own frame
            ' before the placement matrix. This is the same ordering used for the group and radial
            ' matrices.
            geom3d.Transform(transformationMatrixRadial * rotationMatrixRadial)

            SimplePhysical.Outputs("TruncatedRectangularPrism1") = geom3d

            Dim transformationMatrixLadder As Matrix4X4
            Dim translationLadder As Vector, rotationLadder As Vector

            ' The mount group for ladder 1 is offset -DimD × 0.025 in x (-0.0081661 with defaults)
            ' with no rotation. It is reassigned three more times below for the other ladders.
            translationLadder = New Vector(-DimD.Value * 0.025, 0, 0)
            rotationLadder = New Vector(0, 0, 0)
            transformationMatrixLadder = GetTransformationMatrix(translationLadder, rotationLadder)
            ' The guard and extrusion length is DimC / 2 − DimA × 0.275. Defaults give 0.229108 −
            ' 0.15443835 = 0.07466965. A DimA larger than about 0.909 × DimC removes boxes 1 and 2
            ' of every mount.
            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then

                '------------------------------------
                ' Construct the Mount1Box1
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 - (DimC.Value - DimE.Value), DimC.Value / 2.0)
                ' Boxes 1 and 2 flank y = DimF / 2 at a distance of DimC − DimE (0.023114 with
                ' defaults). This gives y = 0.053086 and 0.099314, both at z = DimC / 2 =
                ' 0.229108.
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                ' A thin profile: half-width (DimC − DimE) / 2 = 0.011557 and half-thickness DimD
                ' × 0.025 = 0.0081661 with defaults.
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount1Box1") = geom3d

            End If

            ' Box 2 is box 1 moved +2 × (DimC − DimE) in y; the guard, length and profile are the
            ' same.
            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then
                '------------------------------------
                ' Construct the Mount1Box2
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 + (DimC.Value - DimE.Value), DimC.Value / 2.0)
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount1Box2") = geom3d

            End If

            ' The third box subtracts another DimC − DimE from both its guard and its length.
            ' Defaults give 0.07466965 − 0.023114 = 0.05155565. It is the first box of a mount to
            ' disappear as DimE shrinks against DimC.
            If DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                '------------------------------------
                ' Construct the Mount1Box3
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0, DimC.Value / 2.0 - (DimC.Value - DimE.Value))
                ' Box 3 is centred on y = DimF / 2 and lowered by DimC − DimE to z = 0.205994 with
                ' defaults. Its profile below is three times wider, with a half-width of 0.034671.
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount1Box3") = geom3d

            End If

            '-------------------------------------------------------------------------------------
            ' Construct Ladder2 
            '-------------------------------------------------------------------------------------

            translationLadder = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            ' Ladder 2 shifts the whole mount by -DimF in y. Its boxes centre on y = DimF / 2 −
            ' DimF = -0.0762 with defaults, so the two mounts are DimF apart, centre to centre.
            rotationLadder = New Vector(0, 0, 0)
            transformationMatrixLadder = GetTransformationMatrix(translationLadder, rotationLadder)

            ' Mount 2 repeats mount 1's three boxes, guards and lengths exactly; only the group
            ' matrix differs.
            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then

                '------------------------------------
                ' Construct the Mount2Box1
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 - (DimC.Value - DimE.Value), DimC.Value / 2.0)
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount2Box1") = geom3d

            End If

            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then
                '------------------------------------
                ' Construct the Mount2Box2
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 + (DimC.Value - DimE.Value), DimC.Value / 2.0)
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount2Box2") = geom3d

            End If

            If DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                '------------------------------------
                ' Construct the Mount2Box3
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0, DimC.Value / 2.0 - (DimC.Value - DimE.Value))
                rotationRadial = New Vector(0, Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount2Box3") = geom3d

            End If

            '-------------------------------------------------------------------------------------
            ' Construct Ladder 3 
            '-------------------------------------------------------------------------------------
            translationLadder = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            ' Ladder 3 adds -DimE in z to ladder 2's offset. Together with the local z values and
            ' the -π/2 Y rotation below, this mirrors mount 2 across z = 0.
            rotationLadder = New Vector(0, 0, 0)
            transformationMatrixLadder = GetTransformationMatrix(translationLadder, rotationLadder)

            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then

                '------------------------------------
                ' Construct the Mount3Box1
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 - (DimC.Value - DimE.Value), DimC.Value / 2.0 - (DimC.Value - DimE.Value))
                ' The local z is DimC / 2 − (DimC − DimE). After the ladder's -DimE it lands at
                ' -DimC / 2 (-0.229108 with defaults), the mirror of mount 2 box 1. The -π/2
                ' rotation sends the extrusion the other way.
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount3Box1") = geom3d

            End If

            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then
                '------------------------------------
                ' Construct the Mount3Box2
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 + (DimC.Value - DimE.Value), DimC.Value / 2.0 - (DimC.Value - DimE.Value))
                ' Same mirror as box 1, offset +2 × (DimC − DimE) in y.
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount3Box2") = geom3d

            End If

            ' Here the local z is DimC / 2, which ends at DimC / 2 − DimE = -0.205994 after the
            ' ladder offset. This mirrors mount 2 box 3, so boxes 1 and 3 swap their local heights
            ' relative to mounts 1 and 2.
            If DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                '------------------------------------
                ' Construct the Mount3Box3
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0, DimC.Value / 2.0)
                ' The rotation of -π/2 about Y matches boxes 1 and 2 of this mount, so all three
                ' extrude in the same direction.
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount3Box3") = geom3d

            End If

            '-------------------------------------------------------------------------------------
            ' Construct Ladder4 
            '-------------------------------------------------------------------------------------
            translationLadder = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            ' Ladder 4 is ladder 1 shifted -DimE in z with no y shift. Its three boxes mirror
            ' mount 1 across z = 0, using the same local values as mount 3.
            rotationLadder = New Vector(0, 0, 0)
            transformationMatrixLadder = GetTransformationMatrix(translationLadder, rotationLadder)

            ' The guard is the same as for every first and second mount box.
            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then

                '------------------------------------
                ' Construct the Mount4Box1
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 - (DimC.Value - DimE.Value), DimC.Value / 2.0 - (DimC.Value - DimE.Value))
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount4Box1") = geom3d

            End If


            If DimC.Value / 2.0 - DimA.Value * 0.275 > 0 Then
                '------------------------------------
                ' Construct the Mount4Box2
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0 + (DimC.Value - DimE.Value), DimC.Value / 2.0 - (DimC.Value - DimE.Value))
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275, True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount4Box2") = geom3d

            End If

            ' The local z of DimC / 2 ends at DimC / 2 − DimE after the ladder offset, as for
            ' Mount3Box3.
            If DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                '------------------------------------
                ' Construct the Mount4Box3
                '------------------------------------
                translationRadial = New Vector(0, DimF.Value / 2.0, DimC.Value / 2.0)
                rotationRadial = New Vector(0, -Math.PI / 2, 0)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

                Dim controlPointCollection As Collection(Of Position)
                transformationMatrixRadial = transformationMatrixLadder * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                controlPointCollection = New Collection(Of Position)
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, (DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, DimD.Value * 0.05 / 2.0))
                controlPointCollection.Add(New Position(0, -(DimC.Value - DimE.Value) * 3.0 / 2.0, -DimD.Value * 0.05 / 2.0))


                geom3d = New Projection3d(New LineString3d(controlPointCollection), New Vector(1.0, 0, 0), DimC.Value / 2.0 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("Mount4Box3") = geom3d

            End If

            ' Identity group matrix for the two switch parts.
            translationSwitch = New Vector(0, 0, 0)
            rotationSwitch = New Vector(0, 0, 0)
            transformationMatrixSwitch = GetTransformationMatrix(translationSwitch, rotationSwitch)

            '-------------------------------------------------------------------------------------
            ' Construct Switch Box Cylinder 1
            '-------------------------------------------------------------------------------------
            If DimB.Value / 2.0 - DimB.Value * 0.6 / 2.0 > 0 Then
                '------------------------------------
                ' Construct the SwitchCylinder1
                '------------------------------------
                translationRadial = New Vector(-DimK.Value - DimG.Value / 2.0 - DimD.Value * 0.15 / 4.0, -DimB.Value / 2.0, DimA.Value * 0.275)
                ' With the defaults, the switch cylinder sits at x = -DimK − DimG / 2 − DimD ×
                ' 0.0375 = -0.11410315. It is placed at y = -DimB / 2 = -0.202946 and z = DimA ×
                ' 0.275 = 0.15443835. The guard DimB / 2 − DimB × 0.3 = DimB × 0.2 reduces to DimB
                ' > 0.
                rotationRadial = New Vector(0, 0, Math.PI / 2)
                transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)


                transformationMatrixRadial = transformationMatrixSwitch * transformationMatrixRadial
                symbolHelper.SetActiveMatrix(New Matrix4X4())
                ' The cylinder's length is DimB × 0.2, which is 0.0811784 with defaults. Its
                ' radius is the same DimD × 0.0375 used by the clamp bolts.
                geom3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimD.Value * 0.15 / 2.0 / 2.0, DimB.Value / 2.0 - DimB.Value * 0.6 / 2.0)
                geom3d.Transform(transformationMatrixRadial)
                SimplePhysical.Outputs("SwitchCylinder1") = geom3d

            End If


            '-------------------------------------------------------------------------------------
            ' Construct Switch Box Trapezoid1
            '-------------------------------------------------------------------------------------
            translationRadial = New Vector(-DimK.Value - DimG.Value / 2.0 - DimD.Value * 0.15 / 4.0, -DimB.Value / 2.0 + (DimB.Value - DimB.Value * 0.9) / 4.0, DimA.Value * 0.275)
            ' The switch prism has no size guard, so SwitchPrism1 is always written. Its y sits
            ' DimB × 0.025 inside the cylinder's (-0.1927987 with defaults), at the same x and z,
            ' flipped π about Y.
            rotationRadial = New Vector(0, Math.PI, 0)
            transformationMatrixRadial = GetTransformationMatrix(translationRadial, rotationRadial)

            transformationMatrixRadial = transformationMatrixSwitch * transformationMatrixRadial

            symbolHelper.SetActiveMatrix(New Matrix4X4())
            ' The sizes are DimB × 0.05 by DimD × 0.075, then DimB × 0.05 by DimD × 0.15. The last
            ' length is DimD − DimK − DimG / 2 − DimD × 0.0375. Defaults give 0.0202946 ×
            ' 0.0244983, 0.0202946 × 0.0489966, and 0.21254085. That last value goes negative if
            ' the conduit offsets exceed the body depth.
            geom3d = symbolHelper.CreateTrapezoid(OccurrenceConnection, (DimB.Value - DimB.Value * 0.9) / 2.0, DimD.Value * 0.15 / 2.0, (DimB.Value - DimB.Value * 0.9) / 2.0, DimD.Value * 0.15, DimD.Value - DimK.Value - DimG.Value / 2.0 - DimD.Value * 0.15 / 4.0, True)


            ' This rebuilds the same axis permutation used for the truncated prism, so the two
            ' trapezoids are reoriented identically before placement.
            rotationMatrixRadial = New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)

            geom3d.Transform(transformationMatrixRadial * rotationMatrixRadial)

            SimplePhysical.Outputs("SwitchPrism1") = geom3d

        Catch e As System.Exception
            Throw
        End Try
    End Sub

#Region "Ports"

#Region "EvaluateAssembly"
    ''' <summary>
    ''' Brings each assembly output up to date with the same rule, then runs the weight and CG hook.
    ''' The rule has four steps. Skip an output the user has deleted. Create it if it does not
    ''' exist. Otherwise re-evaluate it only when the user has not taken control of its behaviour.
    ''' Finally, record whether it may be deleted on its own.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must run first, because every CreateCablePortN and EvaluateCablePortN helper
            ' dereferences _equipment. The cast throws if the occurrence is not an Equipment.
            _equipment = CType(Occurrence, Equipment)

            'Output1: DatumPoint1
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Creation already evaluates the new object, so the ElseIf only re-evaluates an
                ' existing output. An output under user control keeps whatever the user set.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' This follows the user-control state on every pass, so it can change between
                ' evaluations as control is taken or released.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Ports 1 to 6 repeat the datum pattern in order. Each port is independent, so
            ' deleting or taking control of one does not affect the others.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            If Not CablePort4.HasBeenDeletedByUser Then
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                ElseIf Not IsBehaviorControlledByUser(CablePort4.Output) Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If

            If Not CablePort5.HasBeenDeletedByUser Then
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                ElseIf Not IsBehaviorControlledByUser(CablePort5.Output) Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If

            If Not CablePort6.HasBeenDeletedByUser Then
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                ElseIf Not IsBehaviorControlledByUser(CablePort6.Output) Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If

            ' This runs after all seven outputs have been handled. The occurrence is passed as the
            ' business object.
            Me.EvaluateWeightCG(Occurrence)
        Catch e As System.Exception
            Throw
        End Try
    End Sub
#End Region

#Region "CablePort"
    ''' <summary>
    ''' Creates port 1 on the equipment with the part number, index 1 and a False flag. It points
    ''' the port constraint at the CablePort1 output, then evaluates the port once so it has a
    ''' location before it is returned.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = cablePort
        ' Creation and re-evaluation share one code path. A change to the placement in
        ' EvaluateCablePort1 therefore applies to both new and existing ports.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Places cable port 1 using the same translation and rotation as the ControlConduit1 cylinder
    ''' in ConstructOutputs. The two must be edited together to stay aligned.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Placement is by reference geometry. Location and normal are still written below for
        ' consumers that read them directly.
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        'Also set location and normal vector, as it is used in Cable Tray, JB, Trace path.
        Dim translationControlConduit As Vector = New Vector(-DimK.Value, 0, DimE.Value / 2.0)
        Dim rotationControlConduit As Vector = New Vector(0, Math.PI / 2, 0)
        ' The equipment matrix is on the left, so the local conduit placement is carried into
        ' model coordinates. At the local level, port 1 is at (-DimK, 0, DimE / 2), which is
        ' (-0.076454, 0, 0.217551) with defaults.
        Dim cablePortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationControlConduit, rotationControlConduit), Matrix4X4)
        ' The location comes from the origin of the combined matrix and the normal from its X
        ' axis. Both therefore follow the equipment when it moves or rotates.
        cablePort.Location = cablePortMatrix.Origin
        cablePort.NormalVector = cablePortMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        'Also set location and normal vector, as it is used in Cable Tray, JB, Trace path.
        Dim translationControlConduit As Vector = New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2.0)
        ' This port shares conduit 2's translation (-DimK, DimJ, DimE / 2) and its π/2 turn about
        ' Y.
        Dim rotationControlConduit As Vector = New Vector(0, Math.PI / 2, 0)
        Dim cablePortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationControlConduit, rotationControlConduit), Matrix4X4)
        cablePort.Location = cablePortMatrix.Origin
        cablePort.NormalVector = cablePortMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort3.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        'Also set location and normal vector, as it is used in Cable Tray, JB, Trace path.
        Dim translationControlConduit As Vector = New Vector(-DimK.Value - DimK.Value / 3.0, -DimJ.Value, DimE.Value / 2.0)
        ' This port shares conduit 3's translation, which puts x at -DimK × 4 / 3 and y at -DimJ.
        Dim rotationControlConduit As Vector = New Vector(0, Math.PI / 2, 0)
        Dim cablePortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationControlConduit, rotationControlConduit), Matrix4X4)
        cablePort.Location = cablePortMatrix.Origin
        cablePort.NormalVector = cablePortMatrix.XAxis
    End Sub

    Private Function CreateCablePort4() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort4.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort4(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        'Also set location and normal vector, as it is used in Cable Tray, JB, Trace path.
        Dim translationControlConduit As Vector = New Vector(-DimK.Value, 0, -DimE.Value / 2.0)
        ' Ports 4 to 6 reuse ports 1 to 3's x and y with z negated. Each pair is -DimE / 2 and
        ' +DimE / 2 on the same conduit line, DimE apart, which equals the conduit cylinder
        ' length. The rotation is unchanged.
        Dim rotationControlConduit As Vector = New Vector(0, Math.PI / 2, 0)
        Dim cablePortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationControlConduit, rotationControlConduit), Matrix4X4)
        cablePort.Location = cablePortMatrix.Origin
        cablePort.NormalVector = cablePortMatrix.XAxis
    End Sub

    Private Function CreateCablePort5() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort5.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort5(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        'Also set location and normal vector, as it is used in Cable Tray, JB, Trace path.
        Dim translationControlConduit As Vector = New Vector(-DimK.Value, DimJ.Value, -DimE.Value / 2.0)
        ' This port mirrors port 2 at z = -DimE / 2.
        Dim rotationControlConduit As Vector = New Vector(0, Math.PI / 2, 0)
        Dim cablePortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationControlConduit, rotationControlConduit), Matrix4X4)
        cablePort.Location = cablePortMatrix.Origin
        cablePort.NormalVector = cablePortMatrix.XAxis
    End Sub

    Private Function CreateCablePort6() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort6.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort6(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        'Also set location and normal vector, as it is used in Cable Tray, JB, Trace path.
        Dim translationControlConduit As Vector = New Vector(-DimK.Value - DimK.Value / 3.0, -DimJ.Value, -DimE.Value / 2.0)
        ' This port mirrors port 3 at z = -DimE / 2.
        Dim rotationControlConduit As Vector = New Vector(0, Math.PI / 2, 0)
        Dim cablePortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationControlConduit, rotationControlConduit), Matrix4X4)
        cablePort.Location = cablePortMatrix.Origin
        cablePort.NormalVector = cablePortMatrix.XAxis
    End Sub
#End Region

#Region "DatumPoint"
    ''' <summary>
    ''' Creates the datum shape at the local origin with no axis direction, evaluates it, and
    ''' returns it. The aspect argument is the integer 256 cast to AspectID.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim datumPos As Position = New Position(0, 0, 0)
        Dim datumPoint As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.None, datumPos)
        Dim businessObject As BusinessObject = datumPoint
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Every evaluation re-pins the datum to (0, 0, 0) relative to its parent. This runs on each
    ''' EvaluateAssembly unless the user controls the datum.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = CType(businessObject, GenericShape)
        Dim datumPos As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumPoint, datumPos)
    End Sub
#End Region

#End Region

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Returns Math.Atan of d, in radians within (-π/2, π/2).
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#Region "Interface Implementation ICustomWeightCG"

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

#Region "Piping End Preparation"
    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's end-preparation, flange, liner, wall and rating values
    ''' as public fields. Nothing here ties it to the cable ports or shapes above.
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
        ''' Copies each property of the given PipePortDef in turn. Only FlangeProjection and
        ''' SeatingDepth depend on another value; every other field mirrors its source directly.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard

            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only termination class 5 keeps the flange projection and seating depth. Every other
            ' class sets both to 0. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are still copied unconditionally.
            If (pipePortDef.TerminationClass = 5) Then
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

            ' The NPD size and its unit string are kept as separate fields, so the numeric size
            ' has no meaning without NPDUnitType.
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
