' Builds a parametric solid model of an equipment item from twelve dimension inputs, then keeps
' its datum point and two cable ports in place. ConstructOutputs makes each physical solid either
' as a cylinder or as a closed profile extruded along local +X. It places each one with a matrix
' from GetTransformationMatrix, and a solid is skipped when its size does not come out positive.
' EvaluateAssembly first stores the occurrence in _equipment, which the port methods then read. It
' creates or re-places the datum point at the origin and the two ports at the ends of the
' through-feed along Z. Each port matrix is the equipment matrix times a local matrix from the
' same function.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Which physical outputs exist depends on the inputs, because ConstructOutputs leaves out each
''' shape whose governing size is zero or negative.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), Ingr.SP3D.Common.Middle.Services.SymbolVersion("1.0.0.0")>
Public Class EDSXCS_TF_TG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Properties"
    ''' <summary>
    ''' Set at the start of EvaluateAssembly. CreateCablePort1/2 and EvaluateCablePort1/2 read its
    ''' Part and Matrix, so those methods must only run after that assignment.
    ''' </summary>
    Dim _equipment As Global.Ingr.SP3D.Equipment.Middle.Equipment
#End Region

#Region "Input Definitions"
    ''' <summary>
    ''' Inputs are numbered in order, with the catalog part first and the eleven doubles after it.
    ''' The last attribute argument of each double is its default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Full Z extent of the enclosure rectangle, spanning -B/2 to B/2. It also sets the Z offsets
    ''' of the hubs, ports, mounting plates, ridges, nuts and LEDs.
    ''' </summary>
    <InputDouble(2, "DimB", "B", 0.129286)>
    Public DimB As InputDouble
    ''' <summary>
    ''' Bolt-hole cylinders use half of this as their radius. It also widens both mounting plates.
    ''' </summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)>
    Public DimBHDia As InputDouble
    ''' <summary>
    ''' The two bolt holes sit at Y = +BHGap1/2 and -BHGap1/2. For example, with the default
    ''' 0.066802 they sit at +/-0.033401.
    ''' </summary>
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)>
    Public DimBHGap1 As InputDouble
    ''' <summary>
    ''' Z spacing of the bolt holes, which are placed at Z = +BHGap2/2 and -BHGap2/2 on diagonally
    ''' opposite corners.
    ''' </summary>
    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)>
    Public DimBHGap2 As InputDouble
    ''' <summary>
    ''' Full Y extent of the enclosure rectangle. Ridges and nuts are placed at fractions of it
    ''' (0.45C, 0.25C).
    ''' </summary>
    <InputDouble(6, "DimC", "C", 0.182626)>
    Public DimC As InputDouble
    ''' <summary>
    ''' X depth at which LED1 and LED2 begin. All four LED cylinders exist only when D is greater
    ''' than G + 0.03.
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.187452)>
    Public DimD As InputDouble
    ''' <summary>
    ''' Length of Hub1 and the Z thickness of MountPlate1. Hub1 and CablePort1 both sit at Z = B/2 +
    ''' E.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.020574)>
    Public DimE As InputDouble
    ''' <summary>
    ''' Hub radius and also the hubs' and ports' offset toward -X.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.01905)>
    Public DimF As InputDouble
    ''' <summary>
    ''' Depth of the enclosure body toward -X. The cover, ridges, nuts and LED3/LED4 are stacked
    ''' outward from X = -G.
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.077724)>
    Public DimG As InputDouble
    ''' <summary>
    ''' Length of the bolt-hole cylinders and thickness of both mounting plates along X. Zero or
    ''' less omits all four of those shapes.
    ''' </summary>
    <InputDouble(11, "DimH", "H", 0.011938)>
    Public DimH As InputDouble
    ''' <summary>
    ''' Z distance between the two cable ports. The part beyond B + E becomes Hub2's length. With
    ''' the defaults, 0.172212 - (0.129286 + 0.020574) = 0.022352.
    ''' </summary>
    <InputDouble(12, "DimThruFeed", "Thru Feed", 0.172212)>
    Public DimThruFeed As InputDouble
#End Region

#Region "Output Definitions"
    ''' <summary>
    ''' These three outputs are business objects handled in EvaluateAssembly. The solids go into
    ''' SimplePhysical.Outputs by name instead.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
#End Region

#Region "Aspect Definitions"
    ''' <summary>
    ''' Every solid built in ConstructOutputs is stored under this aspect.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region

    ''' <summary>
    ''' Builds a placement matrix from a translation and three rotation angles by way of a unit
    ''' quaternion, with Q1, Q2 and Q3 as the vector part and Q4 as the scalar part. X is read
    ''' as the angle behind Sb, Y behind Sh, and Z behind Sa. Half-angle sines and cosines keep
    ''' the quaternion at unit length, so nothing needs normalising. Entries 0 to 11 hold the
    ''' rotation and entries 12 to 14 the translation, so the shape is turned first and then
    ''' shifted in the parent's axes.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' X, Y and Z are halved because the quaternion is built from half-angle terms. With all
        ' angles zero, Sh = Sa = Sb = 0 and Ch = Ca = Cb = 1, so Q4 = 1, Q1 = Q2 = Q3 = 0, and the
        ' rotation part is the identity.
        Dim Sh As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim Ch As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim Sa As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim Ca As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim Sb As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim Cb As Double = System.Math.Cos(eulerAngles.X / 2)
        Dim ChCa As Double = Ch * Ca
        Dim ShSa As Double = Sh * Sa
        ' Worked case Z = PI, X = Y = 0: Sa = 1, Ca = 0, Sh = Sb = 0. This gives Q1 = Q2 = Q4 = 0
        ' and Q3 = 1, so the entries below become 0 → -1, 5 → -1, 10 → 1, a half turn about Z that
        ' negates X and Y.
        Dim Q1 As Double = (Sb * ChCa - Cb * ShSa)
        Dim Q2 As Double = (Cb * Sh * Ca + Sb * Ch * Sa)
        Dim Q3 As Double = (Cb * Ch * Sa - Sb * Sh * Ca)
        Dim Q4 As Double = (Cb * ChCa + Sb * ShSa)

        Dim oM As New Matrix4X4()
        With oM
            ' Entries 0-2, 4-6 and 8-10 are the images of the X, Y and Z axes, with a zero fourth
            ' entry in each group. For Y = PI/2 the quaternion is Q2 = Q4 = 0.7071, which puts (0,
            ' 0, -1) in entries 0-2 and (1, 0, 0) in entries 8-10.
            .SetIndexValue(0, Q4 * Q4 + Q1 * Q1 - Q2 * Q2 - Q3 * Q3)
            .SetIndexValue(1, 2 * Q1 * Q2 + 2 * Q4 * Q3)
            .SetIndexValue(2, 2 * Q1 * Q3 - 2 * Q4 * Q2)
            .SetIndexValue(3, 0.0)

            .SetIndexValue(4, 2 * Q1 * Q2 - 2 * Q4 * Q3)
            .SetIndexValue(5, Q4 * Q4 - Q1 * Q1 + Q2 * Q2 - Q3 * Q3)
            .SetIndexValue(6, 2 * Q2 * Q3 + 2 * Q4 * Q1)
            .SetIndexValue(7, 0.0)

            .SetIndexValue(8, 2 * Q1 * Q3 + 2 * Q4 * Q2)
            .SetIndexValue(9, 2 * Q2 * Q3 - 2 * Q4 * Q1)
            .SetIndexValue(10, Q4 * Q4 - Q1 * Q1 - Q2 * Q2 + Q3 * Q3)
            .SetIndexValue(11, 0.0)

            ' The translation is added after the rotation, so an offset is measured in the parent
            ' axes regardless of the angles passed.
            .SetIndexValue(12, translation.X)
            .SetIndexValue(13, translation.Y)
            .SetIndexValue(14, translation.Z)
            .SetIndexValue(15, 1.0)
        End With

        Return oM
    End Function

#Region "Construct Outputs"
    ''' <summary>
    ''' Each block follows the same steps: build a local placement, prefix it with the base matrix,
    ''' create the shape at the local origin, transform it, then store it by name. A shape whose
    ''' block condition fails is simply not added.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' Create an instance of the symbol geometry helper to store references to the created symbol geometries. 
            ' These references are required to position the symbol geometries.
            Dim oSymbolGeomHelper As SymbolGeometryHelper = New SymbolGeometryHelper()

            ' Both matrices are overwritten before use. They exist only so each block can reuse
            ' the same variables.
            Dim oFullMatrix As Matrix4X4 = New Matrix4X4
            Dim oSymMatrix As Matrix4X4 = New Matrix4X4
            'Create Geometry
            Dim oTranslation As Vector
            Dim oEulerAngles As Vector

            'Create Base Coordinate System for this Assy (with a Reference Point)
            Dim oTranslationRP As Vector = New Vector(0, 0, 0)
            Dim oEulerAnglesRP As Vector = New Vector(0, 0, 0)
            ' Zero translation and zero angles make this the identity. Every later oSymMatrix *
            ' oFullMatrix therefore leaves the local placement unchanged, but it gives one place
            ' to move the whole symbol.
            oSymMatrix = GetTransformationMatrix(oTranslationRP, oEulerAnglesRP)

            ' BoltHole1
            If DimH.Value > 0 Then
                ' Hole 1 is at (+BHGap1/2, +BHGap2/2) in Y/Z. The PI turn about Z sends its length
                ' toward -X, the same side as the enclosure.
                oTranslation = New Vector(0, DimBHGap1.Value / 2, DimBHGap2.Value / 2)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                ' Base matrix on the left, so the local placement is applied first and the
                ' symbol-wide one last.
                oFullMatrix = oSymMatrix * oFullMatrix

                ' Gives the helper a fresh matrix before each shape so no earlier setting carries
                ' over. Placement comes only from Transform afterwards.
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oBoltHole1 As Geometry3d
                ' Radius is half the diameter input and length is DimH. With the defaults that is
                ' 0.004318 by 0.011938.
                oBoltHole1 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
                oBoltHole1.Transform(oFullMatrix)
                SimplePhysical.Outputs("BoltHole1") = oBoltHole1
            End If
            ' BoltHole2
            If DimH.Value > 0 Then
                ' Both offsets are negated, so hole 2 sits on the diagonally opposite corner from
                ' hole 1.
                oTranslation = New Vector(0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oBoltHole2 As Geometry3d
                oBoltHole2 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
                oBoltHole2.Transform(oFullMatrix)
                SimplePhysical.Outputs("BoltHole2") = oBoltHole2
            End If
            ' Enclosure1
            If DimG.Value > 0 Then
                ' Extruded along +X by G and then turned half a turn about Z, the box ends up
                ' spanning X = -G to 0. The Y flip leaves the symmetric rectangle unchanged.
                oTranslation = New Vector(0, 0, 0)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                ' Closed rectangle in the YZ plane, C wide in Y and B tall in Z. The fifth point
                ' repeats the first to close the outline.
                pPosCln.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                pPosCln.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                pPosCln.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                pPosCln.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                pPosCln.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), DimG.Value, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("Enclosure1") = poGeom
            End If
            ' EnclosureCover1
            If True Then
                ' Built with no size check, even when G is 0. Shifted to -G and turned, the 0.01
                ' slab covers X = -G - 0.01 to -G.
                oTranslation = New Vector(-DimG.Value, 0, 0)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                pPosCln.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                pPosCln.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                pPosCln.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                pPosCln.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                pPosCln.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), 0.01, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("EnclosureCover1") = poGeom
            End If
            ' ExtrudedSolid3
            If DimC.Value * 0.4 > 0 Then

                ' A PI/2 turn about Z maps local X to +Y and local Y to -X. The extrusion
                ' therefore runs from Y = -0.45C to -0.05C, and the 0.02 profile height reaches
                ' from X = -G - 0.01 out to -G - 0.03, on top of the cover.
                oTranslation = New Vector(-DimG.Value - 0.01, -DimC.Value * 0.45, 0)
                oEulerAngles = New Vector(0, 0, PI / 2)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                ' Trapezoid in the YZ plane: base 0.7B at local Y = 0, top 0.5B at local Y = 0.02,
                ' closed back to the first point.
                pPosCln.Add(New Position(0, 0, -DimB.Value * 0.35))
                pPosCln.Add(New Position(0, 0.02, -DimB.Value * 0.25))
                pPosCln.Add(New Position(0, 0.02, DimB.Value * 0.25))
                pPosCln.Add(New Position(0, 0, DimB.Value * 0.35))
                pPosCln.Add(New Position(0, 0, -DimB.Value * 0.35))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), DimC.Value * 0.4, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("ExtrudedSolid3") = poGeom
            End If
            ' ExtrudedSolid4
            If DimC.Value * 0.4 > 0 Then

                ' Starting at +0.45C, this is the mirror of ExtrudedSolid3 across the XZ plane.
                oTranslation = New Vector(-DimG.Value - 0.01, DimC.Value * 0.45, 0)
                ' With Y = PI and Z = PI/2: Sh = 1, Ch = 0, Sa = Ca = 0.7071, so Q1 = -0.7071, Q2
                ' = 0.7071, Q3 = Q4 = 0. That maps X to -Y, Y to -X and Z to -Z. The extrusion
                ' heads from +0.45C down to +0.05C, and the profile still rises toward -X.
                oEulerAngles = New Vector(0, PI, PI / 2)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                pPosCln.Add(New Position(0, 0, -DimB.Value * 0.35))
                pPosCln.Add(New Position(0, 0.02, -DimB.Value * 0.25))
                pPosCln.Add(New Position(0, 0.02, DimB.Value * 0.25))
                pPosCln.Add(New Position(0, 0, DimB.Value * 0.35))
                pPosCln.Add(New Position(0, 0, -DimB.Value * 0.35))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), DimC.Value * 0.4, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("ExtrudedSolid4") = poGeom
            End If
            ' Hub1
            If DimE.Value > 0 Then
                ' Same translation as CablePort1, Z = B/2 + E, which is 0.085217 with the
                ' defaults. The Y angle is +PI/2 here but -PI/2 for the port, so the two must be
                ' changed together.
                oTranslation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
                oEulerAngles = New Vector(0, PI / 2, 0)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oHub1 As Geometry3d
                ' DimF * 2 / 2 reduces to DimF, so the radius equals the hub's X offset.
                oHub1 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimE.Value)
                oHub1.Transform(oFullMatrix)
                SimplePhysical.Outputs("Hub1") = oHub1
            End If
            ' Hub2
            If DimThruFeed.Value - (DimB.Value + DimE.Value) > 0 Then
                ' Same translation as CablePort2, Z = B/2 + E - ThruFeed, which is -0.086995 with
                ' the defaults. The hub uses -PI/2 and the port uses +PI/2.
                oTranslation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value - DimThruFeed.Value)
                oEulerAngles = New Vector(0, -PI / 2, 0)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oHub2 As Geometry3d
                ' Length ThruFeed - (B + E) matches the block condition. It is 0.022352 with the
                ' defaults, and the hub is skipped when it is not positive.
                oHub2 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimThruFeed.Value - (DimB.Value + DimE.Value))
                oHub2.Transform(oFullMatrix)
                SimplePhysical.Outputs("Hub2") = oHub2
            End If
            ' LED1
            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                ' No rotation. Starts at X = -D, offset +0.25C in Y and +0.13B in Z, with a fixed
                ' radius of 0.0125.
                oTranslation = New Vector(-DimD.Value, DimC.Value * 0.25, DimB.Value * 0.13)
                oEulerAngles = New Vector(0, 0, 0)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oLED As Geometry3d
                ' Length D - (G + 0.03). G + 0.03 is the cover's outer face (G + 0.01) plus the
                ' 0.02 ridge height. With the defaults: 0.187452 - 0.107724 = 0.079728.
                oLED = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, DimD.Value - (DimG.Value + 0.03))
                oLED.Transform(oFullMatrix)
                SimplePhysical.Outputs("LED1") = oLED
            End If
            ' LED2
            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                ' Same as LED1 with Y negated.
                oTranslation = New Vector(-DimD.Value, -DimC.Value * 0.25, DimB.Value * 0.13)
                oEulerAngles = New Vector(0, 0, 0)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oLED As Geometry3d
                oLED = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, DimD.Value - (DimG.Value + 0.03))
                oLED.Transform(oFullMatrix)
                SimplePhysical.Outputs("LED2") = oLED
            End If
            ' LED3
            If (DimD.Value - (DimG.Value + 0.03)) / 2 > 0 Then
                ' Starts at X = -(G + 0.03) with half of LED1's length (0.039864 with the
                ' defaults). It sits at -0.13B in Z, the opposite side from LED1/LED2. Its
                ' condition is equivalent to LED1's.
                oTranslation = New Vector(-(DimG.Value + 0.03), -DimC.Value * 0.25, -DimB.Value * 0.13)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oLED As Geometry3d
                oLED = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, (DimD.Value - (DimG.Value + 0.03)) / 2)
                oLED.Transform(oFullMatrix)
                SimplePhysical.Outputs("LED3") = oLED
            End If
            ' LED4
            If (DimD.Value - (DimG.Value + 0.03)) / 2 > 0 Then
                ' Same as LED3 with Y negated.
                oTranslation = New Vector(-(DimG.Value + 0.03), DimC.Value * 0.25, -DimB.Value * 0.13)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim oLED As Geometry3d
                oLED = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, (DimD.Value - (DimG.Value + 0.03)) / 2)
                oLED.Transform(oFullMatrix)
                SimplePhysical.Outputs("LED4") = oLED
            End If
            ' MountPlate1
            If DimH.Value > 0 Then
                ' With w = (BHDia + BHGap1/2)/2, the Y offset simplifies to -w + 2w = w, so the
                ' plate spans Y = 0 to 2w. The Z centre (E + B)/2 makes it span B/2 to B/2 + E.
                ' With the defaults that is Y 0 to 0.042037 and Z 0.064643 to 0.085217, which
                ' contains BoltHole1 at (0.033401, 0.074676).
                oTranslation = New Vector(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2 + DimBHGap1.Value / 2 + DimBHDia.Value, (DimE.Value + DimB.Value) / 2)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                ' Rectangle 2w wide in Y and E tall in Z, centred on the local origin and closed
                ' by repeating the first point.
                pPosCln.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
                pPosCln.Add(New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
                pPosCln.Add(New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False))
                pPosCln.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False))
                pPosCln.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))

                Dim poGeom As Geometry3d
                ' Extruded DimH along +X and then turned by PI about Z, so, like the bolt holes,
                ' it spans X = -H to 0.
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), DimH.Value, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("MountPlate1") = poGeom
            End If
            ' MountPlate2
            If DimH.Value > 0 Then
                ' Y offset is -w, so the plate spans Y = -2w to 0. Its Z centre puts it between
                ' -B/2 - L and -B/2, where L = ThruFeed - (B + E) (Hub2's length). With the
                ' defaults that is -0.086995 to -0.064643, which contains BoltHole2.
                oTranslation = New Vector(0, -(-(DimBHDia.Value + DimBHGap1.Value / 2) / 2 + DimBHGap1.Value / 2 + DimBHDia.Value), -((DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2) - DimB.Value / 2)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                ' Z height is L, the same expression as Hub2's length, while Y width is 2w as for
                ' MountPlate1.
                pPosCln.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                pPosCln.Add(New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                pPosCln.Add(New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, (DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                pPosCln.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, (DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                pPosCln.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), DimH.Value, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("MountPlate2") = poGeom
            End If
            ' Nut1
            If True Then
                ' Built with no size check. It sits on the cover's outer face X = -(G + 0.01) at
                ' (+0.45C, +0.42B). The PI turn sends its 0.005 thickness toward -X.
                oTranslation = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.45, DimB.Value * 0.42)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                pPosCln.Add(New Position(0, 0, -0.006))
                ' Regular hexagon with circumradius 0.006: sin(60°) * 0.006 ≈ 0.005196, and
                ' sqrt(0.005196² + 0.003²) = 0.006, so every vertex is 0.006 from the centre.
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, 0, 0.006))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, 0, -0.006))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), 0.005, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("Nut1") = poGeom
            End If
            ' Nut2
            If True Then
                ' Same hexagon at (-0.45C, +0.42B).
                oTranslation = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.45, DimB.Value * 0.42)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                pPosCln.Add(New Position(0, 0, -0.006))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, 0, 0.006))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, 0, -0.006))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), 0.005, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("Nut2") = poGeom
            End If
            ' Nut3
            If True Then
                ' Same hexagon at (+0.45C, -0.42B).
                oTranslation = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.45, -DimB.Value * 0.42)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                pPosCln.Add(New Position(0, 0, -0.006))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, 0, 0.006))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, 0, -0.006))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), 0.005, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("Nut3") = poGeom
            End If
            ' Nut4
            If True Then
                ' Same hexagon at (-0.45C, -0.42B), completing the four corners of the cover face.
                oTranslation = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.45, -DimB.Value * 0.42)
                oEulerAngles = New Vector(0, 0, PI)
                oFullMatrix = GetTransformationMatrix(oTranslation, oEulerAngles)
                oFullMatrix = oSymMatrix * oFullMatrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim pPosCln As New Collection(Of Position)
                pPosCln.Add(New Position(0, 0, -0.006))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, -Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, 0, 0.006))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, 0.003))
                pPosCln.Add(New Position(0, Sin(60 * PI / 180) * 0.006, -0.003))
                pPosCln.Add(New Position(0, 0, -0.006))

                Dim poGeom As Geometry3d
                poGeom = New Projection3d(New LineString3d(pPosCln), New Vector(1, 0, 0), 0.005, True)
                poGeom.Transform(oFullMatrix)
                SimplePhysical.Outputs("Nut4") = poGeom
            End If


        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace, so any failing shape aborts the
            ' whole construction.
            Throw
        End Try
    End Sub
#End Region

#Region "Evaluate"
    ''' <summary>
    ''' Each of the three outputs follows the same rule. Once deleted by the user it is left alone.
    ''' If it does not exist yet it is created. If it exists and the user does not control its
    ''' behaviour, it is re-placed from the current inputs.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' Must come first: the port methods below read _equipment.Part and _equipment.Matrix.
            _equipment = CType(Me.Occurrence, Global.Ingr.SP3D.Equipment.Middle.Equipment)

            ' Evaluate DatumPoint1
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A user-controlled output is neither recreated nor re-placed, so later input
                ' changes do not move it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' An output can be deleted on its own only while the user controls it.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same create-or-re-place rule as DatumPoint1, for port 1.
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' Same rule for port 2.
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If


            ' Runs after all outputs are evaluated. The method it calls has an empty body.
            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Ports Added"

    ''' <summary>
    ''' Called from EvaluateAssembly only when CablePort1.Output is Nothing. The port is numbered 1
    ''' and tied to the equipment's part number.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' create the port placed at the equipment's origin
        Dim oPort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        oPort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim port As BusinessObject = oPort
        ' evaluating the port transforms it to the proper location
        EvaluateCablePort1(port)
        ' Returns the port already placed, so the first evaluation shows it in position.
        CreateCablePort1 = port
    End Function

    ''' <summary>
    ''' Runs both on creation and on each later evaluation, so its location always follows the
    ''' current inputs and the equipment's current matrix.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim oPort As CablePort = businessObject
        ' distance from the equipment origin to the port origin
        oPort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oTranslation As Vector
        Dim oEulerAngles As Vector
        ' Identical to Hub1's translation: X = -F, Z = B/2 + E (0.085217 with the defaults).
        oTranslation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
        ' With Y = -PI/2, Q2 = -0.7071 and Q4 = 0.7071, so entries 0-2 of the local matrix are (0,
        ' 0, 1). Before the equipment matrix is applied, this port's X direction points along +Z,
        ' away from the body.
        oEulerAngles = New Vector(0, -PI / 2, 0)

        ' The equipment matrix on the left takes the local placement into the equipment's global
        ' position and orientation.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oTranslation, oEulerAngles)

        ' Only the origin and X axis are used. The rest of the matrix has no effect on the port.
        oPort.Location = portMatrix.Origin
        oPort.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Mirrors CreateCablePort1 with port number 2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' create the port placed at the equipment's origin
        Dim oPort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        oPort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim port As BusinessObject = oPort
        ' evaluating the port transforms it to the proper location
        EvaluateCablePort2(port)
        CreateCablePort2 = port
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim oPort As CablePort = businessObject
        ' distance from the equipment origin to the port origin
        oPort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oTranslation As Vector
        Dim oEulerAngles As Vector
        ' Z = B/2 + E - ThruFeed (-0.086995 with the defaults), so the two ports are exactly
        ' ThruFeed apart along Z.
        oTranslation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value - DimThruFeed.Value)
        ' +PI/2 gives entries 0-2 of (0, 0, -1), the reverse of port 1, so each port faces away
        ' from the other.
        oEulerAngles = New Vector(0, PI / 2, 0)

        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oTranslation, oEulerAngles)

        oPort.Location = portMatrix.Origin
        oPort.NormalVector = portMatrix.XAxis
    End Sub
#End Region

#Region "Datum Shapes Added"
    ''' <summary>
    ''' Creates the datum at the equipment origin and immediately evaluates it, as the ports are.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim poPosition As Position = New Position(0, 0, 0)
        Dim oDatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), poPosition, False)
        Dim datum As BusinessObject = oDatumPoint1
        ' evaluating the datum shape transforms it to the proper location
        EvaluateDatumPoint1(datum)
        CreateDatumPoint1 = datum
    End Function

    ''' <summary>
    ''' Resets the datum to the parent's origin on each evaluation, so it stays at (0, 0, 0)
    ''' relative to the equipment.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim oDatumPoint1 As GenericShape = businessObject
        Dim poPosition As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(oDatumPoint1, poPosition)
    End Sub

#End Region

    ''' <summary>
    ''' Thin wrapper over Math.Atan, giving an angle in radians between -PI/2 and PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

#Region "ICustomWeightCG Functions"
    ''' <summary>
    ''' Called at the end of EvaluateAssembly. Its body is empty, so no weight or centre of gravity
    ''' is set here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region

    ''' <summary>
    ''' Flat copy of a pipe port definition's values into plain fields, with the NPD split into a
    ''' size and a unit string.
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
        ''' Copies each value straight across, except FlangeProjection and SeatingDepth, which
        ''' depend on the termination class.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only for termination class 5 do FlangeProjection and SeatingDepth take the
            ' definition's values. Otherwise both are 0.0, while the unconditioned fields still
            ' carry the raw values.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0.0
                Me.SeatingDepth = 0.0
            End If
            ' The enum flow direction is stored as its Long value.
            Me.FlowDirection = CType(pipePortDef.FlowDirection, Long)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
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
