' Builds the solid model of a pole-mounted light fixture (an arm, a hat, hinges, a housing, an LED
' dish and a luminaire) from eight length inputs, and maintains a datum point and a cable port on
' the placed equipment. ConstructOutputs models each solid in local coordinates and places it with
' a matrix from GetTransformationMatrix. Each head part is then composed with a head-centre
' translation and stored by name in the SimplePhysical aspect. EvaluateAssembly must store the
' occurrence in _equipment before the cable-port helpers run, because they read its part number
' and matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services

<CacheOptionAttribute(CType(4, CacheOptionType))> _
<VariableOutputsAttribute()> _
<SymbolVersionAttribute("1.0.0.0")> _
Public Class VMVLStanchion
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is Nothing until EvaluateAssembly assigns it, and
    ''' CreateCablePort1 and EvaluateCablePort1 dereference it.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Inputs are numbered in declaration order; the doubles follow the catalog part, and their
    ''' defaults are the figures used in the worked examples below.
    ''' </summary>
    <InputCatalogPartAttribute(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Default arm width 0.088646 gives the arm profiles a Y extent of ±0.044323.
    ''' </summary>
    <InputDoubleAttribute(2, "DimArmWid", "Arm Width", 0.088646)> Public DimArmWid As InputDouble

    <InputDoubleAttribute(3, "DimHatDep", "Hat Depth", 0.05334)> Public DimHatDep As InputDouble

    <InputDoubleAttribute(4, "DimHatWid", "Hat Width", 0.295148)> Public DimHatWid As InputDouble

    <InputDoubleAttribute(5, "DimHeadDep", "Head Depth", 0.28194)> Public DimHeadDep As InputDouble

    <InputDoubleAttribute(6, "DimHeadDia", "Head Diameter", 0.258572)> Public DimHeadDia As InputDouble

    <InputDoubleAttribute(7, "DimHToPole", "Head to Pole Center", 0.24765)> Public DimHToPole As InputDouble

    <InputDoubleAttribute(8, "DimLFLen", "Light Fixture Length", 0.407162)> Public DimLFLen As InputDouble

    ''' <summary>
    ''' The datum point output is created and re-evaluated in EvaluateAssembly, not in
    ''' ConstructOutputs.
    ''' </summary>
    <AssemblyOutputAttribute(1, "DatumPoint1")> _
    <CustomPropertyManagementAttribute("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' The cable port output is filled by CreateCablePort1 and kept oriented by EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutputAttribute(2, "CablePort1")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput


    ''' <summary>
    ''' Every solid built in ConstructOutputs is stored in this aspect under a fixed key such as
    ''' "Arm", "Hat" or "LED".
    ''' </summary>
    <AspectAttribute("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Turns Euler angles (X, Y, Z in radians) into a unit quaternion built from half-angle sines
    ''' and cosines. It writes the matching rotation into indices 0-10 and the translation into
    ''' 12-14, with index 15 set to 1. Zero angles give qw = 1 and the other components 0, so the
    ''' rotation block is the identity and only the translation remains.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        Dim sina, cosa, sinb, cosb, sinc, cosc As Double

        sina = Math.Sin(eulerAngles.Y / 2)
        cosa = Math.Cos(eulerAngles.Y / 2)
        sinb = Math.Sin(eulerAngles.Z / 2)
        cosb = Math.Cos(eulerAngles.Z / 2)
        sinc = Math.Sin(eulerAngles.X / 2)
        cosc = Math.Cos(eulerAngles.X / 2)

        Dim cosaCosb As Double = cosa * cosb
        Dim sinaSinb As Double = sina * sinb

        Dim qx, qy, qz, qw As Double

        qx = sinc * cosaCosb - cosc * sinaSinb
        qy = cosc * sina * cosb + sinc * cosa * sinb
        qz = cosc * cosa * sinb - sinc * sina * cosb
        qw = cosc * cosaCosb + sinc * sinaSinb

        ' Worked example for angles (0, π/2, 0): qy = qw = 0.7071 and qx = qz = 0. Indices 0-2
        ' become (0, 0, -1), 4-6 stay (0, 1, 0) and 8-10 become (1, 0, 0), which is a quarter turn
        ' about Y.
        Dim transMat As New Matrix4X4

        transMat.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        transMat.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        transMat.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        transMat.SetIndexValue(3, 0)

        transMat.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        transMat.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        transMat.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        transMat.SetIndexValue(7, 0)

        transMat.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        transMat.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        transMat.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        transMat.SetIndexValue(11, 0)

        transMat.SetIndexValue(12, translation.X)
        transMat.SetIndexValue(13, translation.Y)
        transMat.SetIndexValue(14, translation.Z)
        transMat.SetIndexValue(15, 1)

        Return transMat

    End Function


    ''' <summary>
    ''' Each solid follows the same steps: set translation and angles, build geometryCenter,
    ''' optionally left-multiply by the head matrix transMatrix, reset the helper's active matrix,
    ''' create the shape and assign it to a named output. Several solids are gated on their size
    ''' being positive, so zero or negative inputs omit those outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            Dim geomHelper As New SymbolGeometryHelper

            Dim translation As Vector
            Dim eulerAngles As Vector

            Dim geometryCenter As New Matrix4X4
            Dim transMatrix As New Matrix4X4

            Dim _arm As Boolean
            Dim geometry As Geometry3d
            Dim armBoundary As Collection(Of Position)

            Dim _top As Boolean


            _arm = True


            ' The lower arm is centred 0.030607 behind the origin and DimHatDep/6 up. With the
            ' default hat depth of 0.05334, its profile is 0.01778 tall and its centre sits at Z =
            ' 0.00889.
            translation = New Vector(-0.030607, 0, ((DimHatDep.Value / 3) / 2))
            eulerAngles = New Vector(0, 0, 0)
            geometryCenter = GetTransformationMatrix(translation, eulerAngles)

            ' Reset before every shape so that the placement comes only from the explicit
            ' Transform call, not from a matrix left over from the previous solid.
            geomHelper.SetActiveMatrix(New Matrix4X4)


            'Lower Arm
            armBoundary = New Collection(Of Position)

            ' A closed rectangle in the YZ plane (the first point is repeated at the end) that is
            ' DimArmWid wide and DimHatDep/3 tall. Extruding it along +X by 0.061214 (twice
            ' 0.030607) spans the short stub.
            armBoundary.Add(New Position(0, -DimArmWid.Value / 2, -(DimHatDep.Value / 3) / 2, False))
            armBoundary.Add(New Position(0, DimArmWid.Value / 2, -(DimHatDep.Value / 3) / 2, False))
            armBoundary.Add(New Position(0, DimArmWid.Value / 2, (DimHatDep.Value / 3) / 2, False))
            armBoundary.Add(New Position(0, -DimArmWid.Value / 2, (DimHatDep.Value / 3) / 2, False))
            armBoundary.Add(New Position(0, -DimArmWid.Value / 2, -(DimHatDep.Value / 3) / 2, False))


            'Lower arm
            geometry = New Projection3d(New LineString3d(armBoundary), New Vector(1, 0, 0), 0.061214, True)
            ' This solid is not composed with transMatrix, so it stays at the symbol origin rather
            ' than at the head.
            geometry.Transform(geometryCenter)

            SimplePhysical.Outputs("ArmLower") = geometry


            ' The head centre sits at X = DimHToPole and Z = DimHatDep/3. With zero angles this is
            ' a pure translation; the defaults give (0.24765, 0, 0.01778). All later head parts
            ' are left-multiplied by it.
            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)

            'Pole stalk

            If (DimHToPole.Value + 0.030607 > 0) Then

                ' Composing with transMatrix adds the two translations. X becomes DimHToPole -
                ' DimHToPole - 0.030607 = -0.030607, so the arm starts where the stub starts and
                ' its extrusion of length DimHToPole + 0.030607 ends exactly at the head centre.
                ' With defaults the length is 0.278257 and Z = 0.01778 + 0.02667 = 0.04445.
                translation = New Vector(-(DimHToPole.Value + 0.030607), 0, (DimHatDep.Value / 2))
                eulerAngles = New Vector(0, 0, 0)
                geometryCenter = GetTransformationMatrix(translation, eulerAngles)
                geometryCenter = transMatrix * geometryCenter

                geomHelper.SetActiveMatrix(New Matrix4X4)


                armBoundary = New Collection(Of Position)

                ' Same rectangle as the stub, but with the full DimHatDep height instead of a
                ' third of it.
                armBoundary.Add(New Position(0, -DimArmWid.Value / 2, -(DimHatDep.Value) / 2, False))
                armBoundary.Add(New Position(0, DimArmWid.Value / 2, -(DimHatDep.Value) / 2, False))
                armBoundary.Add(New Position(0, DimArmWid.Value / 2, (DimHatDep.Value) / 2, False))
                armBoundary.Add(New Position(0, -DimArmWid.Value / 2, (DimHatDep.Value) / 2, False))
                armBoundary.Add(New Position(0, -DimArmWid.Value / 2, -(DimHatDep.Value) / 2, False))

                'Arm
                geometry = New Projection3d(New LineString3d(armBoundary), New Vector(1, 0, 0), DimHToPole.Value + 0.030607, True)
                geometry.Transform(geometryCenter)

                SimplePhysical.Outputs("Arm") = geometry


            End If


            'Head Bottom


            If (DimHatDep.Value > 0) Then


                ' The quarter turn about Y reorients the helper's cylinder. The translation lifts
                ' it by one hat depth above the head centre. The cylinder has the full head radius
                ' and is DimHatDep long.
                translation = New Vector(0, 0, DimHatDep.Value)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryCenter = GetTransformationMatrix(translation, eulerAngles)
                geometryCenter = transMatrix * geometryCenter

                geomHelper.SetActiveMatrix(New Matrix4X4)

                geometry = geomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, (DimHatDep.Value))
                geometry.Transform(geometryCenter)
                SimplePhysical.Outputs("Hat") = geometry
            End If


            ' Equivalent to DimHatDep > 0. This cylinder sits at the head centre and is slightly
            ' narrower (98% of the head radius) and 80% as long as the hat.
            If (((DimHatDep.Value * 0.8) > 0)) Then

                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryCenter = GetTransformationMatrix(translation, eulerAngles)
                geometryCenter = transMatrix * geometryCenter

                geomHelper.SetActiveMatrix(New Matrix4X4)
                geometry = geomHelper.CreateCylinder(OccurrenceConnection, (DimHeadDia.Value * 0.98) / 2, (DimHatDep.Value * 0.8))
                geometry.Transform(geometryCenter)
                SimplePhysical.Outputs("HatLower") = geometry

            End If


            'Hinges Lower


            _top = True


            'Hinge1 Lower
            translation = New Vector(0, DimHeadDia.Value / 2 * 0.98, -(DimHatDep.Value / 4))

            ' Lower hinges sit on the HatLower rim (98% of the head radius), a quarter hat depth
            ' below the head centre. For angles (π, 0, π/2) the quaternion is (0.7071, 0.7071, 0,
            ' 0) and index 10 of the rotation is -1. For the upper hinges' (0, 0, π/2) it is +1,
            ' so the two pairs are mirrored along Z.
            eulerAngles = New Vector(Math.PI, 0, Math.PI / 2)
            geometryCenter = GetTransformationMatrix(translation, eulerAngles)
            geometryCenter = transMatrix * geometryCenter

            geomHelper.SetActiveMatrix(New Matrix4X4)

            'Upper boundary.
            Dim lightning2 As Collection(Of Position)


            lightning2 = New Collection(Of Position)

            ' Top outline of the hinge: a 0.0254 by 0.00635 strip starting at Y = -DimHatDep/4.
            ' Its height is (DimHatWid - DimHeadDia)/2 plus 2% of the head radius; the defaults
            ' give 0.018288 + 0.00258572 = 0.02087372.
            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))
            lightning2.Add(New Position((-0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))

            lightning2.Add(New Position((-0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))
            lightning2.Add(New Position((0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))

            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))

            'Lower boundary.
            Dim lightning As Collection(Of Position)


            lightning = New Collection(Of Position)

            ' Base outline at Z = 0: 0.0254 wide and DimHatDep/2 deep, centred on the origin.
            ' Ruling it to the narrow top strip gives a tapered wedge.
            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((-0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((-0.0127), (DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((0.0127), (DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            geometry = New Ruled3d(New LineString3d(lightning2), New LineString3d(lightning), True)
            ' The fixed matrix has a single 1 in each of its first three rows, so its rotation
            ' part only permutes the axes. Combined with geometryCenter, it turns the wedge built
            ' along local Z into its final direction.
            geometry.Transform((geometryCenter * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)))


            SimplePhysical.Outputs("HingeLower1") = geometry

            'Hinge2 Lower
            _top = True


            ' This is the mirror of the first lower hinge: the negative Y offset and the -π/2 turn
            ' about Z put it on the opposite side of the head.
            translation = New Vector(0, -(DimHeadDia.Value / 2) * 0.98, -(DimHatDep.Value / 4))

            eulerAngles = New Vector(Math.PI, 0, -Math.PI / 2)
            geometryCenter = GetTransformationMatrix(translation, eulerAngles)
            geometryCenter = transMatrix * geometryCenter

            geomHelper.SetActiveMatrix(New Matrix4X4)

            'Upper boundary

            lightning2 = New Collection(Of Position)

            ' The outline is identical to the first lower hinge, so both lower wedges have the
            ' same size and taper.
            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))
            lightning2.Add(New Position((-0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))

            lightning2.Add(New Position((-0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))
            lightning2.Add(New Position((0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))

            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.02)))


            lightning = New Collection(Of Position)

            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((-0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((-0.0127), (DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((0.0127), (DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))


            geometry = New Ruled3d(New LineString3d(lightning2), New LineString3d(lightning), True)
            geometry.Transform((geometryCenter * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)))


            SimplePhysical.Outputs("HingeLower2") = geometry


            'Hinges Upper


            _top = True


            'Hinge1 Upper
            translation = New Vector(0, (DimHeadDia.Value / 2) * 0.99, (DimHatDep.Value / 4))

            ' Upper hinges sit slightly farther out (99% of the head radius) and a quarter hat
            ' depth above the head centre, with no half turn about X.
            eulerAngles = New Vector(0, 0, Math.PI / 2)
            geometryCenter = GetTransformationMatrix(translation, eulerAngles)
            geometryCenter = transMatrix * geometryCenter

            geomHelper.SetActiveMatrix(New Matrix4X4)

            'Upper boundary.

            lightning2 = New Collection(Of Position)

            ' The top strip uses 1% instead of 2% of the head radius, so the upper wedges are
            ' shorter. With defaults the height is 0.018288 + 0.00129286 = 0.01958086.
            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
            lightning2.Add(New Position((-0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))

            lightning2.Add(New Position((-0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
            lightning2.Add(New Position((0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))

            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))


            'Lower boundary.
            lightning = New Collection(Of Position)

            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((-0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((-0.0127), (DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((0.0127), (DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            geometry = New Ruled3d(New LineString3d(lightning2), New LineString3d(lightning), True)
            geometry.Transform((geometryCenter * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)))


            SimplePhysical.Outputs("HingeUpper1") = geometry

            'Hinge2 Upper
            _top = True


            ' This mirrors the first upper hinge across the XZ plane, with a negative Y offset and
            ' a -π/2 turn.
            translation = New Vector(0, -(DimHeadDia.Value / 2) * 0.99, (DimHatDep.Value / 4))

            eulerAngles = New Vector(0, 0, -Math.PI / 2)
            geometryCenter = GetTransformationMatrix(translation, eulerAngles)
            geometryCenter = transMatrix * geometryCenter

            geomHelper.SetActiveMatrix(New Matrix4X4)

            'Make upper lightning
            lightning2 = New Collection(Of Position)

            ' The outline matches the first upper hinge, 1% variant.
            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
            lightning2.Add(New Position((-0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))

            lightning2.Add(New Position((-0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
            lightning2.Add(New Position((0.0127), (0.00635 - ((DimHatDep.Value / 2) / 2)) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))

            lightning2.Add(New Position((0.0127), (-(DimHatDep.Value / 2) / 2) + (0), ((DimHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))

            'Make lower lightning
            lightning = New Collection(Of Position)

            ' The base outline is the same for all four hinges.
            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((-0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((-0.0127), (DimHatDep.Value / 2) / 2, (0)))
            lightning.Add(New Position((0.0127), (DimHatDep.Value / 2) / 2, (0)))

            lightning.Add(New Position((0.0127), -(DimHatDep.Value / 2) / 2, (0)))

            'Transform lightning
            geometry = New Ruled3d(New LineString3d(lightning2), New LineString3d(lightning), True)
            ' The same axis-permuting matrix is used for every hinge, so each wedge's local frame
            ' is handled identically before placement.
            geometry.Transform((geometryCenter * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)))


            SimplePhysical.Outputs("HingeUpper2") = geometry

            'Housing

            If ((DimHeadDep.Value - (DimHatDep.Value * 2.7)) > 0) Then


                'Make housing with cylinder
                translation = New Vector(0, 0, -(DimHatDep.Value * 1.2))
                ' The housing starts 1.2 hat depths below the head centre. It is only built when
                ' the head is deeper than 2.7 hat depths; the defaults give 0.28194 - 0.144018 =
                ' 0.137922 of housing length.
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryCenter = GetTransformationMatrix(translation, eulerAngles)
                geometryCenter = transMatrix * geometryCenter

                geomHelper.SetActiveMatrix(New Matrix4X4)

                ' The radius simplifies to DimLFLen - DimHToPole - 0.030607. The defaults give
                ' 0.407162 - 0.24765 - 0.030607 = 0.128905.
                geometry = geomHelper.CreateCylinder(OccurrenceConnection, ((DimLFLen.Value - DimHToPole.Value - 0.030607) * 2 / 2), (DimHeadDep.Value - (DimHatDep.Value * 2.7)))
                geometry.Transform(geometryCenter)

                SimplePhysical.Outputs("Housing") = geometry

            End If

            'Led

            _top = True


            ' The dish sits at -(DimHeadDep - 1.5·DimHatDep); the defaults give -(0.28194 -
            ' 0.08001) = -0.20193. Its base radius is 40% of the head diameter (0.1034288 by
            ' default) and both of its other dimensions are half a hat depth.
            translation = New Vector(0, 0, -(DimHeadDep.Value - (DimHatDep.Value * 1.5)))
            eulerAngles = New Vector(0, Math.PI / 2, 0)
            geometryCenter = GetTransformationMatrix(translation, eulerAngles)
            geometryCenter = transMatrix * geometryCenter

            geomHelper.SetActiveMatrix(New Matrix4X4)

            geometry = geomHelper.CreateEllipticalDish(OccurrenceConnection, (DimHeadDia.Value * 0.8) / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            geometry.Transform(geometryCenter)

            SimplePhysical.Outputs("LED") = geometry

            'Make luminaire with cylinder
            If (((DimHatDep.Value * 0.4) > 0)) Then

                ' The luminaire cylinder sits 0.8 hat depths below the head centre. Its radius is
                ' 35% of the head diameter and its length is 0.4 hat depths, and the guard reduces
                ' to DimHatDep > 0.
                translation = New Vector(0, 0, -(DimHatDep.Value * 0.8))
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryCenter = GetTransformationMatrix(translation, eulerAngles)
                geometryCenter = transMatrix * geometryCenter

                geomHelper.SetActiveMatrix(New Matrix4X4)

                geometry = geomHelper.CreateCylinder(OccurrenceConnection, ((DimHeadDia.Value * 0.7) / 2), DimHatDep.Value * 0.4)
                geometry.Transform(geometryCenter)

                SimplePhysical.Outputs("Lumenaire1") = geometry

            End If

            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)


            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)


            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)


            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            eulerAngles = New Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Assigns _equipment first, then handles each output by the same rule. An output the user
    ''' deleted is left alone, a missing one is created, and an existing one is re-evaluated only
    ''' while the user has not taken control of it. The weight and CG evaluation runs last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Get the equipment. This is used to set locations and matrices of other parts.
            _equipment = CType(Occurrence, Equipment)

            'Create or evaluate the datum point 1.
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' The first evaluation takes this branch. Create functions also evaluate before
                ' returning, so a new output is positioned immediately.
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If (IsBehaviorControlledByUser(DatumPoint1.Output) = False) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Set after creation or evaluation so that it reflects the output's current state,
                ' including one that was just created.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Create or evaluate the cable port 1
            If CablePort1.HasBeenDeletedByUser = False Then
                If (CablePort1.Output Is Nothing) Then
                    ' This branch depends on _equipment having been set above, because
                    ' CreateCablePort1 reads its part number and matrix.
                    CablePort1.Output = CreateCablePort1()
                Else
                    If (IsBehaviorControlledByUser(CablePort1.Output) = False) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' The interface member is called with the occurrence after both outputs are settled.
            Me.EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds port number 1 on the equipment, using the part number of the equipment's catalog
    ''' part. It then places the port through EvaluateCablePort1, so creation and later updates
    ''' share one placement rule.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As CablePort
        cablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort1(businessObject)

        Return businessObject

    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Runs on every evaluation, so any placement type set elsewhere is overwritten each time.
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim translation As Vector
        Dim eulerAngles As Vector
        Dim transMatrix As Matrix4X4

        ' The translation is zero and the angles are a quarter turn about Y, so this matrix only
        ' reorients the port relative to the equipment's own matrix.
        translation = New Vector(0, 0, 0)
        eulerAngles = New Vector(0, Math.PI / 2, 0)

        ' Left-multiplying by the equipment matrix expresses the port frame in model space, so the
        ' port follows the equipment when it moves.
        transMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        ' The location is the origin of the composed frame, and the port normal is its X axis,
        ' which the quarter turn about Y has rotated.
        cablePort.Location = transMatrix.Origin
        cablePort.NormalVector = transMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape at the local origin, then immediately positions it through
    ''' EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As New Position(0, 0, 0)

        Dim datumPoint As GenericShape
        datumPoint = Me.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), position, False)

        Dim businessObject As BusinessObject = datumPoint
        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = CType(businessObject, GenericShape)

        ' Re-evaluation always resets the datum to the parent's origin, so it tracks the
        ' equipment.
        Dim position As New Position(0, 0, 0)

        'Set the position of the datumPoint.
        Me.SetChildPositonRelativeToParent(datumPoint, position)

    End Sub

    ''' <summary>
    ''' Returns Math.Atan of the argument, in radians between -π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function

#Region "Piping Port"
    ''' <summary>
    ''' Copies the values of a catalog pipe port definition into plain fields.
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

        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are filled only when TerminationClass is 5;
            ' otherwise both are zero. The raw FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth fields always keep the definition's values.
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
            ' The nominal diameter is split into its numeric size and its unit string.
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

#Region "ICustomWeightCG Members Evalulation"
    ''' <summary>
    ''' Called at the end of each EvaluateAssembly pass with the equipment occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

End Class
