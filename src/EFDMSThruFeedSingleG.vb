' Builds the parametric solid geometry, datum point and two cable ports of an equipment symbol
' from a catalog part and thirteen dimension inputs. ConstructOutputs turns the dimensions into
' named solids in the physical aspect: a body box, a hub cylinder, two bolts, two mount blocks and
' a three-layer surface cover. Each solid is drawn around the local origin and then moved by a
' matrix that GetTransformationMatrix builds from a translation and Euler angles. EvaluateAssembly
' separately creates or refreshes the datum and the ports. It first stores the occurrence in
' _equipment, and the port methods read that field for the part number and the placement matrix.
' The ports reuse the hub geometry: both lie on the hub axis at the two ends of the hub span.
Option Strict Off
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports ppRefdataFunctions = Ingr.SP3D.ReferenceData.Middle
''' <summary>
''' Most solids in ConstructOutputs are added only when a size guard passes, so the set of named
''' physical outputs can change with the input values.
''' </summary>
<CacheOption(CacheOptionType.Transient), VariableOutputs, SymbolVersion("1.0.0.0")>
Public Class EFDMSThruFeedSingleG

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    'Declare equipment
    Private _equipment As Equipment
    ''' <summary>
    ''' Input order numbers run from 1 (the catalog part) to 14. Each InputDouble carries a name, a
    ''' description and a default value, and every worked number in this class uses those defaults.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart


    ''' <summary>
    ''' DimBoltDia is halved to give the radius of both bolt cylinders. DimBoltH and DimBoltV place
    ''' the bolts at (0, DimBoltH, DimBoltV/2) and at the point mirrored through the origin.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    ''' <summary>
    ''' DimHubD is scaled by 1.25 for the hub cylinder and by 1.5 in the mount block sizes.
    ''' DimHubDist sets how far the hub axis sits toward -X. DimHubH extends the hub beyond each end
    ''' of DimLen.
    ''' </summary>
    <InputDouble(5, "DimHubD", "Hub Diameter", 0.01905)> Public DimHubD As InputDouble
    <InputDouble(6, "DimHubDist", "Hub Distance", 0.022225)> Public DimHubDist As InputDouble
    <InputDouble(7, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    ''' <summary>
    ''' DimLen is the body length along Z. The hub span DimLen + 2*DimHubH is 0.12938125 + 0.041275
    ''' = 0.17065625 with the defaults.
    ''' </summary>
    <InputDouble(8, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    ''' <summary>
    ''' DimMThk is both the bolt length and the mount block thickness. When it is zero or negative,
    ''' both bolts are skipped.
    ''' </summary>
    <InputDouble(9, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    ''' <summary>
    ''' ConstructOutputs splits DimSThk into surface cover layers of 0.25, 0.65 and 0.1 of its
    ''' value, stacked in that order toward -X.
    ''' </summary>
    <InputDouble(10, "DimSThk", "Surface Cover Thickness", 0.0460375)> Public DimSThk As InputDouble
    <InputDouble(11, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    ''' <summary>
    ''' The body box runs from x = -(DimDep - DimInDep) to x = -DimDep, which is -0.009525 to
    ''' -0.0777875 with the defaults. The surface cover starts at -DimDep.
    ''' </summary>
    <InputDouble(12, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(13, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble
    <InputDouble(14, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble

    ' Datum output
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Composite)> _
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Derived)> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Derived)> _
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs fills this aspect's Outputs collection by name. Each name is assigned at
    ''' most once per run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Builds a transformation matrix from a translation and Euler angles
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Treats the angles as rotations about X, Y and Z in radians and turns them into a unit
        ' quaternion from half-angle sines and cosines. It then expands the quaternion into a
        ' rotation in elements 0-2, 4-6 and 8-10 and puts the translation in 12-14. Example:
        ' angles (0, π, 0) give sinHalfY = 1 and cosHalfY = 0, so qy = 1 and qx = qz = qw = 0. The
        ' diagonal is then -1, 1, -1, so X and Z change sign. The result is declared as Object;
        ' Option Strict Off lets callers assign it straight to a Matrix4X4.
        Dim sinHalfY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosHalfY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinHalfZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosHalfZ As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinHalfX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosHalfX As Double = Math.Cos(eulerAngles.X / 2)
        Dim cosYcosZ As Double = cosHalfY * cosHalfZ
        Dim sinYsinZ As Double = sinHalfY * sinHalfZ
        ' Quaternion components
        Dim qx As Double = sinHalfX * cosYcosZ - cosHalfX * sinYsinZ
        Dim qy As Double = cosHalfX * sinHalfY * cosHalfZ + sinHalfX * cosHalfY * sinHalfZ
        Dim qz As Double = cosHalfX * cosHalfY * sinHalfZ - sinHalfX * sinHalfY * cosHalfZ
        Dim qw As Double = cosHalfX * cosYcosZ + sinHalfX * sinYsinZ
        Dim oMatrix As Matrix4X4 = New Matrix4X4
        ' With angles (0, π/2, 0) the half-angle sine and cosine are both about 0.7071, so qy = qw
        ' ≈ 0.7071. Elements 0-2 come out as (0, 0, -1) and elements 8-10 as (1, 0, 0).
        oMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        oMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        oMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        ' Elements 3, 7 and 11 stay 0 and element 15 is 1, so the matrix only rotates and
        ' translates, with no scaling or projection terms.
        oMatrix.SetIndexValue(3, 0)
        oMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        oMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        oMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        oMatrix.SetIndexValue(7, 0)
        oMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        oMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        oMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        oMatrix.SetIndexValue(11, 0)
        ' The translation goes in after the rotation terms and does not mix with them, so a shape
        ' turns about its local origin and is then moved to this point.
        oMatrix.SetIndexValue(12, translation.X)
        oMatrix.SetIndexValue(13, translation.Y)
        oMatrix.SetIndexValue(14, translation.Z)
        oMatrix.SetIndexValue(15, 1)
        Return oMatrix
    End Function

    ''' <summary>
    ''' Evaluate Outputs for the symbol
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Pattern for each box: a closed five-point rectangle in the x = 0 plane is extruded along
        ' +X with Projection3d, then moved by its matrix. Cylinders and the trapezoid come from
        ' the symbol helper with OccurrenceConnection. Most pieces sit inside a guard that skips
        ' them when their defining size is not positive.
        Try
            ' Set the output from a symbol helper
            Dim symbolHelper As SymbolGeometryHelper = New SymbolGeometryHelper
            ' Declare transformation matrix
            Dim tMatrix1 As Matrix4X4 = New Matrix4X4
            Dim tMatrix2 As Matrix4X4 = New Matrix4X4
            Dim tMatrix3 As Matrix4X4 = New Matrix4X4
            ' Declare translation and rotation vectors
            Dim oStartPosition As Vector
            Dim oOrientation As Vector
            Dim oControlPoint As ControlPoint

            ' Declare output
            Dim oGeometry As Geometry3d
            ' declare output collections
            Dim oPoints As Collection(Of Position)
            Dim oBCUGeometries As Collection(Of Position)
            ' Declare BCU output
            Dim oBCUOutput As BusinessObject
            ' A list of positions for LineString3d
            Dim oPositions As List(Of Position)

            ' The guard keeps a zero or negative inside depth from producing a flat or inverted
            ' body box.
            If DimInDep.Value > 0 Then
                ' The π rotation about Y flips X, so the +X extrusion of DimInDep runs toward -X
                ' from this start point. The box therefore ends at exactly -DimDep, with the
                ' defaults from -0.009525 to -0.0777875.
                oStartPosition = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                oOrientation = New Vector(0, Math.PI, 0)

                ' Get the matrix
                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                oPoints = New Collection(Of Position)
                ' Add positions to collection
                oPoints.Add(New Position(0, (-DimWid.Value / 2), (-DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (DimWid.Value / 2), (-DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (DimWid.Value / 2), (DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (-DimWid.Value / 2), (DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (-DimWid.Value / 2), (-DimLen.Value / 2), False))

                '  Create LineString from positions
                oGeometry = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), DimInDep.Value, True)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("BodyBox1") = oGeometry
            End If

            ' The guard is on the full hub span, so a negative DimHubH can still pass as long as
            ' the span stays positive.
            If DimLen.Value + 2 * DimHubH.Value > 0 Then
                ' The start point (-0.022225, 0, 0.085328125) is the same local point used for
                ' CablePort1. The cylinder length equals the Z distance between the two ports.
                oStartPosition = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                oOrientation = New Vector(0, Math.PI / 2, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                ' Radius = 1.25*DimHubD/2 = 0.01190625 with the defaults, wider than the DimHubD/2
                ' that the name suggests.
                oGeometry = symbolHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, DimLen.Value + 2 * DimHubH.Value)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("HubCylinder1") = oGeometry
            End If

            ' Get the matrix
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            ' Zero angles give qw = 1 and zero translation, so tMatrix2 is the identity and each
            ' product tMatrix2 * tMatrix1 below equals tMatrix1.
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)

            ' Both bolts use this same guard, so they are always present or absent together.
            If DimMThk.Value > 0 Then
                ' Bolt1 sits at (0, 0.0333375, 0.0746125) with the defaults. Bolt2 uses the
                ' negated offsets, diagonally opposite.
                oStartPosition = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                oOrientation = New Vector(0, Math.PI, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                tMatrix1 = tMatrix2 * tMatrix1
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                ' Radius DimBoltDia/2 = 0.004365625 and length DimMThk = 0.01190625 with the
                ' defaults.
                oGeometry = symbolHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("Bolt1") = oGeometry
            End If

            If DimMThk.Value > 0 Then
                oStartPosition = New Vector(0, (-DimBoltH.Value), (-DimBoltV.Value / 2))
                oOrientation = New Vector(0, Math.PI, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                tMatrix1 = tMatrix2 * tMatrix1
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                oGeometry = symbolHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("Bolt2") = oGeometry
            End If

            ' Multiplying by 1.5 does not change the sign, so this guard is the same as DimHubH >
            ' 0.
            If DimHubH.Value * 1.5 > 0 Then
                ' The Y offset (DimSW - 1.5*DimHubD)/4 is 0.01508125 with the defaults. The Z
                ' value DimLen/2 + DimHubH = 0.085328125 puts this block at the same end as
                ' CablePort1.
                oStartPosition = New Vector(-DimMThk.Value / 2, (DimSW.Value - DimHubD.Value * 1.5) / 4, DimLen.Value / 2 + DimHubH.Value)
                oOrientation = New Vector(0, Math.PI / 2, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                tMatrix1 = tMatrix2 * tMatrix1
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                oPoints = New Collection(Of Position)
                ' The half-width (DimSW + 1.5*DimHubD)/4 is 0.02936875, so the block is 0.0587375
                ' wide and DimMThk thick. It is extruded 1.5*DimHubH = 0.03095625 with the
                ' defaults.
                oPoints.Add(New Position(0, (-((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2), (-DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, ((DimSW.Value + DimHubD.Value * 1.5) / 2 / 2), (-DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, ((DimSW.Value + DimHubD.Value * 1.5) / 2 / 2), (DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, (-((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2), (DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, (-((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2), (-DimMThk.Value / 2), False))

                oGeometry = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (DimHubH.Value * 1.5), True)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("MountBox1") = oGeometry
            End If

            If DimHubH.Value * 1.5 > 0 Then
                ' Negated Y and Z offsets and a -π/2 angle make MountBox2 the point-reflected twin
                ' of MountBox1 at the -Z end, next to CablePort2.
                oStartPosition = New Vector(-DimMThk.Value / 2, (-(DimSW.Value - DimHubD.Value * 1.5) / 4), (-DimLen.Value / 2 - DimHubH.Value))
                oOrientation = New Vector(0, -Math.PI / 2, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                tMatrix1 = tMatrix2 * tMatrix1
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                oPoints = New Collection(Of Position)
                oPoints.Add(New Position(0, (-((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2), (-DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, ((DimSW.Value + DimHubD.Value * 1.5) / 2 / 2), (-DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, ((DimSW.Value + DimHubD.Value * 1.5) / 2 / 2), (DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, (-((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2), (DimMThk.Value / 2), False))
                oPoints.Add(New Position(0, (-((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2), (-DimMThk.Value / 2), False))

                ' Create LineString from positions
                oGeometry = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (DimHubH.Value * 1.5), True)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("MountBox2") = oGeometry
            End If


            ' Get the matrix
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            ' Zero vectors make tMatrix3 the identity as well, so the cover products below equal
            ' tMatrix1.
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)

            ' Multiplying by 0.25 does not change the sign, so this guard is the same as DimSThk >
            ' 0. The same holds for the 0.1 guard below.
            If DimSThk.Value * 0.25 > 0 Then
                ' The first cover layer starts at -DimDep, where the body box ends. After the π
                ' flip it runs to -DimDep - 0.25*DimSThk, which is -0.089296875 with the defaults.
                oStartPosition = New Vector(-DimDep.Value, 0, 0)
                oOrientation = New Vector(0, Math.PI, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                tMatrix1 = tMatrix3 * tMatrix1
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                oPoints = New Collection(Of Position)
                ' This layer covers the full DimSW by DimLen face, 0.0889 by 0.12938125 with the
                ' defaults.
                oPoints.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (DimSW.Value / 2), (-DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (DimSW.Value / 2), (DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (-DimSW.Value / 2), (DimLen.Value / 2), False))
                oPoints.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))

                oGeometry = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("SurfaceCoverBox1") = oGeometry
            End If

            If DimSThk.Value * 0.1 > 0 Then
                ' This box starts at 0.9 of DimSThk and is 0.1 thick, so its outer face is at
                ' -DimDep - DimSThk. With the defaults that is -0.123825. The cover fractions 0.25
                ' + 0.65 + 0.1 add up to the full DimSThk.
                oStartPosition = New Vector((-DimDep.Value - DimSThk.Value * 0.9), 0, 0)
                oOrientation = New Vector(0, Math.PI, 0)

                tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
                tMatrix1 = tMatrix3 * tMatrix1
                symbolHelper.SetActiveMatrix(New Matrix4X4)

                oPoints = New Collection(Of Position)
                ' The outer layer is only 0.6*DimSW by 0.1*DimLen, which is 0.05334 by 0.012938125
                ' with the defaults.
                oPoints.Add(New Position(0, -(DimSW.Value * 0.6) / 2, (-(DimLen.Value * 0.1) / 2), False))
                oPoints.Add(New Position(0, DimSW.Value * 0.6 / 2, (-(DimLen.Value * 0.1) / 2), False))
                oPoints.Add(New Position(0, DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2, False))
                oPoints.Add(New Position(0, -(DimSW.Value * 0.6) / 2, DimLen.Value * 0.1 / 2, False))
                oPoints.Add(New Position(0, -(DimSW.Value * 0.6) / 2, (-(DimLen.Value * 0.1) / 2), False))

                oGeometry = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (DimSThk.Value * 0.1), True)
                oGeometry.Transform(tMatrix1)
                SimplePhysical.Outputs("SurfaceCoverBox2") = oGeometry
            End If


            ' =========================
            ' BEGIN User Defined Prismatic Face Code
            ' =========================

            '  Create transformation matrix

            Dim XObtusa As Boolean = True

            ' The prism starts where SurfaceCoverBox1 ends (-DimDep - 0.25*DimSThk). Its
            ' 0.65*DimSThk height (0.029924375 with the defaults) reaches -DimDep - 0.9*DimSThk,
            ' where SurfaceCoverBox2 begins. Unlike the boxes, it has no size guard.
            oStartPosition = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
            oOrientation = New Vector(0, Math.PI, 0)

            ' Get the matrix
            tMatrix1 = GetTransformationMatrix(oStartPosition, oOrientation)
            tMatrix1 = tMatrix3 * tMatrix1
            symbolHelper.SetActiveMatrix(New Matrix4X4)
            ' The helper receives 0.7*DimSW twice, 0.7*DimLen, 0.4*DimLen and the 0.65*DimSThk
            ' height. The array matrix combined with tMatrix1 in the following Transform has a
            ' single 1 in each row and column and no translation, so it only permutes the axes.
            oGeometry = symbolHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, True)

            ' Apply final matrix
            oGeometry.Transform(tMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            ' Add a name to the output collection
            SimplePhysical.Outputs("SurfaceCoverPrism1") = oGeometry
            ' =========================
            ' End User Defined Prismatic Face Code
            ' =========================

            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(oStartPosition, oOrientation)
            oStartPosition = New Vector(0, 0, 0)
            oOrientation = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(oStartPosition, oOrientation)


        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace, so the host sees
            ' the failure exactly as it arose.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the symbol/assembly. The system automatically keeps a list of all Dependency Properties and placeholder Persistent Properties. 
    ''' This list of properties can be populated in the EvaluateAllOutputs method if desired.  
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must run before any port is handled, because the port create and evaluate
            ' methods read _equipment.Part.PartNumber and _equipment.Matrix.
            _equipment = CType(Occurrence, Equipment)

            ' Handle Output Outputs 
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' Create or re-evaluate output DatumPoint1, if it is not deleted by user.
                If DatumPoint1.Output Is Nothing Then
                    ' Create newly.
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' Evaluate, if outputs are not deleted by user.
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        ' An existing output is recomputed only while the user has not taken
                        ' control of it. A user-controlled output keeps whatever placement it
                        ' already has.
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' An output may be deleted on its own only when it is under user control. The flag
                ' is refreshed on every evaluation, whether the output was just created or already
                ' existed.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Handle Output Outputs 
            If CablePort1.HasBeenDeletedByUser = False Then
                ' Create or re-evaluate output CablePort1, if it is not deleted by user.
                If CablePort1.Output Is Nothing Then
                    ' Create newly.
                    CablePort1.Output = CreateCablePort1()
                Else
                    ' Evaluate, if outputs are not deleted by user.
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Handle Output Outputs 
            If CablePort2.HasBeenDeletedByUser = False Then
                ' Create or re-evaluate output CablePort2, if it is not deleted by user.
                If CablePort2.Output Is Nothing Then
                    ' Create newly.
                    CablePort2.Output = CreateCablePort2()
                Else
                    ' Evaluate, if outputs are not deleted by user.
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Evaluate CustomOutputs
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates cable port number 1 under the equipment's part number and evaluates it before
    ''' returning, so a new port already has its location and normal.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Create distribution port as type of cable
        Dim oDistributionPort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' Establish equipment as owner of port with constraint on ReferenceGeometry
        oDistributionPort.PortConstraint.ReferenceGeometry = CablePort1.Output
        ' Evaluate the port and return
        Dim oBusinessObject As BusinessObject = oDistributionPort
        EvaluateCablePort1(oBusinessObject)
        Return oBusinessObject
    End Function

    ''' <summary>
    ''' Evaluates/Re-evaluates the DistributionPort
    ''' </summary>
    ''' <param name="businessObject">The port business object</param>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Cast the port business object
        Dim oDistributionPort As CablePort = CType(businessObject, CablePort)
        ' Establish the port placement type, this determines how the orientation vectors below are interpreted
        oDistributionPort.PortConstraint.PortPlacementType = PortPlacementType.Cartesian
        ' Declare the local orientation vectors for the port location
        Dim originalLocation As Vector = New Vector((-DimHubDist.Value), 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        ' The local point (-DimHubDist, 0, (DimLen + 2*DimHubH)/2) is the +Z end of the hub
        ' cylinder, (-0.022225, 0, 0.085328125) with the defaults. Premultiplying by
        ' _equipment.Matrix carries that local placement into the equipment's current position and
        ' orientation on every re-evaluation.
        Dim oOrientation As Vector = New Vector(0, Math.PI / 2, 0)
        ' Transform the vectors based on the equipment matrix
        Dim globalPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(originalLocation, oOrientation), Matrix4X4)
        ' Set the location and normal of the port using the PortPlacementType established above
        oDistributionPort.Location = globalPortMatrix.Origin
        ' The normal is the X axis of the combined matrix, so it turns with the equipment.
        ' Locally, the (0, π/2, 0) rotation puts elements 0-2 at (0, 0, -1).
        oDistributionPort.NormalVector = globalPortMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Same steps as CreateCablePort1, but with port number 2 and CablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' Create distribution port as type of cable
        Dim oDistributionPort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        ' Establish equipment as owner of port with constraint on ReferenceGeometry
        oDistributionPort.PortConstraint.ReferenceGeometry = CablePort2.Output
        ' Evaluate the port and return
        Dim oBusinessObject As BusinessObject = oDistributionPort
        EvaluateCablePort2(oBusinessObject)
        Return oBusinessObject
    End Function

    ''' <summary>
    ''' Evaluates/Re-evaluates the DistributionPort
    ''' </summary>
    ''' <param name="businessObject">The port business object</param>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        ' Cast the port business object
        Dim oDistributionPort As CablePort = CType(businessObject, CablePort)
        ' Establish the port placement type, this determines how the orientation vectors below are interpreted
        oDistributionPort.PortConstraint.PortPlacementType = PortPlacementType.Cartesian
        ' Declare the local orientation vectors for the port location
        Dim originalLocation As Vector = New Vector((-DimHubDist.Value), 0, ((-DimLen.Value) - 2 * DimHubH.Value) / 2)
        ' Only the sign of Z differs from CablePort1, and the orientation is the same. With the
        ' defaults the ports sit 0.17065625 apart, the hub cylinder's length.
        Dim oOrientation As Vector = New Vector(0, Math.PI / 2, 0)
        ' Transform the vectors based on the equipment matrix
        Dim globalPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(originalLocation, oOrientation), Matrix4X4)
        ' Set the location and normal of the port using the PortPlacementType established above
        oDistributionPort.Location = globalPortMatrix.Origin
        oDistributionPort.NormalVector = globalPortMatrix.XAxis
    End Sub

    ''' <summary>
    ''' The datum is a point shape at the local origin with no axis direction. It is evaluated once
    ''' before being returned.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' Create the datum shape
        Dim origin As Position = New Position(0, 0, 0)
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Datum, AxisDirection.None, origin, False)

        ' Evaluate the shape and return
        Dim businessObject As BusinessObject = datumShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' Cast the shape
        Dim datumShape As GenericShape = CType(businessObject, GenericShape)
        ' Each re-evaluation places the shape again at local (0, 0, 0) relative to its parent, the
        ' same point used at creation.
        Dim origin As Position = New Position(0, 0, 0)
        ' Establish the datum shape position based on origin and orientation
        SetChildPositonRelativeToParent(datumShape, origin)
    End Sub

    ''' <summary>
    ''' Returns Math.Atan of d in radians, in the open range (-π/2, π/2). For d = 1 it returns about
    ''' 0.7854.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' EvaluateAssembly calls this last with the occurrence. The body is empty, so the call sets no
    ''' weight or centre-of-gravity values.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub


    ' Class PipingPort is defined to store pipe port information
    Private Class PipingPort
        'Declare pipe port information properties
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
        ''' Copies each needed property of a pipe port definition into a plain field, so the values
        ''' can be read later without the definition object.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As ppRefdataFunctions.PipePortDef)
            ' Get information of pipe port definition
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' If pipe is projecting into equipment, set dimension of flange projection and seating depth for port features, otherwise set them to zero
            If pipePortDef.TerminationClass = 5 Then
                ' FlangeProjection and SeatingDepth take the raw values only when TerminationClass
                ' is 5.
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                ' In every other case both are 0.0. FlangeProjectionOrSocketOffset and
                ' SeatingOrGrooveOrSocketDepth still hold the raw values in all cases.
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal size is stored as a number plus a separate units string, and the two
            ' must be read together to interpret NPD.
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
