' Builds a parametric equipment symbol from thirteen dimension inputs. The symbol has an enclosure
' body box, a hub cylinder running past both enclosure ends, two bolts, two mount boxes, two
' stacked surface cover boxes and two cover cylinders, and the class also keeps a datum point and
' two cable ports attached to the placed equipment. ConstructOutputs writes the solids into the
' physical aspect, while EvaluateAssembly creates or refreshes the datum point and ports on each
' evaluation. Both paths turn a translation plus Euler angles into a placement matrix through
' GetTransformationMatrix. EvaluateAssembly must store the occurrence in _equipment before any
' port method runs, and the hub cylinder and both cable ports share offsets that must be changed
' together.
Option Explicit On

Imports System
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Occurrence, OccurrenceConnection and the output members used below come from
''' EquipmentAssemblyDefinition, and the ICustomWeightCG contract is met by EvaluateWeightCG near
''' the end of the class.
''' </summary>
<VariableOutputs(), SymbolVersion("1.0.0.0"), CacheOption(CType(4, CacheOptionType))> _
Public Class EFS2BThruFeedSingleG : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

    'Equipment object
    Private _equipment As Equipment
    ''' <summary>
    ''' Input indices run consecutively from 1, the catalog part, to 14. Each InputDouble attribute
    ''' gives the index, name, description and default value, and the geometry and port methods read
    ''' the current value through .Value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' DimBoltDia is halved to give the radius of both bolt cylinders, which is 0.004365625 with
    ''' the default.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    ''' <summary>
    ''' DimBoltH and DimBoltV place the bolts at opposite corners: Bolt1 at (0, DimBoltH, DimBoltV /
    ''' 2) and Bolt2 at the negated Y and Z, so with the defaults the bolts are 0.149225 apart along
    ''' Z.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    ''' <summary>
    ''' DimDep is the depth at which the surface cover parts begin along negative X, and DimDep
    ''' minus DimInDep is the gap by which the body box is shifted.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0635)> Public DimDep As InputDouble
    ''' <summary>
    ''' DimHubD is scaled by 1.25 wherever it is used: halved for the hub cylinder radius and folded
    ''' into the mount box width and offset.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    ''' <summary>
    ''' DimHubH extends the hub past each enclosure end, so the hub length and both cable port
    ''' offsets use DimLen + 2 * DimHubH, and 1.25 * DimHubH is the mount box sweep depth.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    ''' <summary>
    ''' DimInDep alone sets the body box extrusion depth, because the expression in ConstructOutputs
    ''' reduces to it.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.053975)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    ''' <summary>
    ''' Only fractions of DimSThk are used: a quarter for each cover box and a half for each cover
    ''' cylinder.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble


    ''' <summary>
    ''' Assembly output, may assign custom property link through attribute
    '''   AssemblyOutputAttribute: Index must be unique in assembly.
    '''   CustomPropertyManagement: Links a catalog property 'PropertyName' to a custom interface property 
    '''       'CustomInterface.CustomProperty'.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' This output exposes the CablePort1
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' This output exposes the CablePort2
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' The physical aspect receives up to ten named outputs from ConstructOutputs, each written
    ''' only when its size guard is positive.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition
    ''' <summary>
    ''' Get the transformation matrix using translation and euler angles
    ''' </summary>
    ''' <param name="translation"></param>
    ''' <param name="eulerAngles"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector)
        ' Create rotation quaternion
        Dim tx As Double = System.Math.Sin(eulerAngles.Y / 2)
        ' Half angles are used: tx and ty come from the Y angle, tz and tw from Z, and rx and rw
        ' from X. For angles (0, π, 0) they give tx = 1, ty ≈ 0, tz = 0 and tw = rw = 1.
        Dim ty As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim tz As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim tw As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim rx As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim rw As Double = System.Math.Cos(eulerAngles.X / 2)
        ' Intermediary values
        Dim tytw As Double = ty * tw
        Dim txtz As Double = tx * tz
        ' Quaternion representing rotation
        Dim q0 As Double = rx * tytw - rw * txtz
        ' These terms combine the three half-angle rotations. For (0, π, 0) the result is q1 = 1
        ' and q0 = q2 = q3 = 0 up to rounding, and for all-zero angles it is q3 = 1 with the rest
        ' 0.
        Dim q1 As Double = rw * tx * tw + rx * ty * tz
        Dim q2 As Double = rw * ty * tz - rx * tx * tw
        Dim q3 As Double = rw * tytw + rx * txtz
        ' Matrix to be returned
        Dim m As New Ingr.SP3D.Common.Middle.Matrix4X4
        ' Calculate elements
        m.SetIndexValue(0, q3 * q3 + q0 * q0 - q1 * q1 - q2 * q2)
        ' Elements 0–2, 4–6 and 8–10 hold the quaternion-to-rotation terms. With q1 = 1 the
        ' diagonal becomes −1, 1, −1 with zeros elsewhere, a half turn about Y that negates X and
        ' Z.
        m.SetIndexValue(1, 2 * q0 * q1 + 2 * q3 * q2)
        m.SetIndexValue(2, 2 * q0 * q2 - 2 * q3 * q1)
        m.SetIndexValue(3, 0.0)
        m.SetIndexValue(4, 2 * q0 * q1 - 2 * q3 * q2)
        m.SetIndexValue(5, q3 * q3 - q0 * q0 + q1 * q1 - q2 * q2)
        m.SetIndexValue(6, 2 * q1 * q2 + 2 * q3 * q0)
        m.SetIndexValue(7, 0.0)
        m.SetIndexValue(8, 2 * q0 * q2 + 2 * q3 * q1)
        m.SetIndexValue(9, 2 * q1 * q2 - 2 * q3 * q0)
        m.SetIndexValue(10, q3 * q3 - q0 * q0 - q1 * q1 + q2 * q2)
        m.SetIndexValue(11, 0.0)
        ' The translation goes into elements 12 to 14, with 1 in element 15 and zeros in 3, 7 and
        ' 11, so a point is rotated first and then offset by the given vector.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1.0)
        ' The function declares no return type, so the matrix is returned as Object and converted
        ' when a caller assigns it to a Matrix4X4.
        Return m
    End Function

    ''' <summary>
    ''' Each part follows the same pattern: a guard on its size, a placement from
    ''' GetTransformationMatrix, a profile or cylinder built about the local origin, and then
    ''' Transform into place and storage under a fixed output name.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            'Geometry Creation might be through construction helper, 
            'which can be used to simply your 3D symbol volume creation.

            'Primary Symbol Geometry is created when occurrence.outputcollection("SimplePhysical")(1).level = primary
            'the level of output should be set to primary for the one of the representation in each aspect
            'contributing to weight and CG.
            Dim symbolGeometryHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim localTransform As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim rotTranslationMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4


            ' DimDep − (DimDep − DimInDep) reduces to DimInDep, so the body box is drawn only for
            ' a positive inside depth; with the defaults, 0.0635 − 0.009525 = 0.053975.
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' The half turn about Y flips the +X extrusion to −X, and the shift of −(DimDep −
                ' DimInDep) then places the box between x = −(DimDep − DimInDep) and x = −DimDep,
                ' which is −0.009525 to −0.0635 with the defaults.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                ' The helper's active matrix is reset to a new matrix in every block, so each
                ' part's final position comes from its own Transform call.
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim positions1 As Collection(Of Position) = New Collection(Of Position)
                ' The outline is a rectangle in the x = 0 plane, DimWid across Y and DimLen along
                ' Z, centred on the origin; the fifth point repeats the first to close it.
                positions1.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                positions1.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                positions1.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                positions1.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                positions1.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                Dim locCurve = New LineString3d(positions1)
                ' Projection3d sweeps the closed outline along +X by the inside depth before the
                ' result is moved by rotationMatrix.
                Dim box As Geometry3d = New Projection3d(CType(locCurve, ICurve), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                box.Transform(rotationMatrix)
                SimplePhysical.Outputs("BodyBox1") = box
            End If


            ' The hub is drawn whenever DimLen + 2 * DimHubH is positive; with the defaults its
            ' length is 0.12938125 + 2 * 0.0206375 = 0.17065625.
            If DimLen.Value + 2 * DimHubH.Value > 0 Then
                ' This translation and quarter turn about Y match EvaluateCablePort1 exactly, and
                ' CablePort2 uses the negated Z, so the hub length equals the distance between the
                ' two port points.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                ' The radius is 1.25 * DimHubD / 2, which is 0.0079375 with the default DimHubD of
                ' 0.0127.
                Dim cylinder As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, DimLen.Value + 2 * DimHubH.Value)
                cylinder.Transform(rotationMatrix)
                SimplePhysical.Outputs("HubCylinder1") = cylinder
            End If


            ' Zero translation and zero angles give q3 = 1 and q0 = q1 = q2 = 0, so
            ' translationMatrixMount is the identity and the products below leave each mount
            ' part's transform as computed.
            Dim translationVectorMount As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim eulerAngleVectorMount As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim translationMatrixMount As Matrix4X4 = GetTransformationMatrix(translationVectorMount, eulerAngleVectorMount)

            If DimMThk.Value > 0 Then
                ' Bolt1 goes to (0, DimBoltH, DimBoltV / 2), which is (0, 0.0333375, 0.0746125)
                ' with the defaults, under the same half turn about Y as the body box.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixMount * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                ' Both bolts share radius DimBoltDia / 2 and length DimMThk, so a mount thickness
                ' of zero or less removes them through the guards.
                Dim cylinder As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                cylinder.Transform(rotationMatrix)
                SimplePhysical.Outputs("Bolt1") = cylinder
            End If

            If DimMThk.Value > 0 Then
                ' Bolt2 negates both the Y and Z offsets of Bolt1, so it sits at the diagonally
                ' opposite corner.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixMount * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim cylinder As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                cylinder.Transform(rotationMatrix)

                SimplePhysical.Outputs("Bolt2") = cylinder
            End If

            ' The guard reduces to DimHubH > 0 because 1.25 is positive, and the mount box sweep
            ' is 1.25 * DimHubH, which is 0.025796875 with the defaults.
            If DimHubH.Value * 1.25 > 0 Then

                ' The Z offset DimLen / 2 + DimHubH equals the cable port Z, 0.085328125 with the
                ' defaults. The Y offset DimSW / 4 − 1.25 * DimHubD / 4 is 0.022225 − 0.00396875 =
                ' 0.01825625.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimMThk.Value / 2, DimSW.Value / 4 - (DimHubD.Value * 1.25) / 4, DimLen.Value / 2 + DimHubH.Value)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixMount * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim positions1 As Collection(Of Position) = New Collection(Of Position)
                ' The outline half-width is (DimSW / 2 + 1.25 * DimHubD / 2) / 2, which is
                ' 0.02619375 with the defaults. Its half-height is DimMThk / 2, so the profile is
                ' centred on the origin before placement.
                positions1.Add(New Position(0, -(DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, -DimMThk.Value / 2, False))
                positions1.Add(New Position(0, (DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, -DimMThk.Value / 2, False))
                positions1.Add(New Position(0, (DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, DimMThk.Value / 2, False))
                positions1.Add(New Position(0, -(DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, DimMThk.Value / 2, False))
                positions1.Add(New Position(0, -(DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, -DimMThk.Value / 2, False))
                Dim locCurve = New LineString3d(positions1)
                Dim box As Geometry3d = New Projection3d(CType(locCurve, ICurve), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                box.Transform(rotationMatrix)
                SimplePhysical.Outputs("MountBox1") = box
            End If

            If DimHubH.Value * 1.25 > 0 Then
                ' MountBox2 negates the Y and Z offsets of MountBox1 and turns the opposite way
                ' about Y, placing it at the other hub end and on the other side.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + (DimHubD.Value * 1.25) / 4, -DimLen.Value / 2 - DimHubH.Value)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, -0.5 * Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixMount * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim positions1 As Collection(Of Position) = New Collection(Of Position)
                positions1.Add(New Position(0, -(DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, -DimMThk.Value / 2, False))
                positions1.Add(New Position(0, (DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, -DimMThk.Value / 2, False))
                positions1.Add(New Position(0, (DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, DimMThk.Value / 2, False))
                positions1.Add(New Position(0, -(DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, DimMThk.Value / 2, False))
                positions1.Add(New Position(0, -(DimSW.Value / 2 + ((DimHubD.Value * 1.25) / 2)) / 2, -DimMThk.Value / 2, False))
                Dim locCurve = New LineString3d(positions1)
                Dim box As Geometry3d = New Projection3d(CType(locCurve, ICurve), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                box.Transform(rotationMatrix)
                SimplePhysical.Outputs("MountBox2") = box
            End If

            ' As with the mount matrix, zero inputs make translationMatrixCover the identity.
            Dim translationVectorCover As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim eulerAngleVectorCover As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim translationMatrixCover As Matrix4X4 = GetTransformationMatrix(translationVectorCover, eulerAngleVectorCover)

            ' The guard reduces to DimSThk > 0, and each cover box is DimSThk / 4 thick, 0.0174625
            ' with the defaults.
            If DimSThk.Value * 0.25 > 0 Then
                ' Shifting by −DimDep after the half turn places this box from x = −DimDep to
                ' −DimDep − DimSThk / 4, directly outside the body box's far face; the defaults
                ' give −0.0635 to −0.0809625.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimDep.Value, 0, 0)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixCover * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim positions1 As Collection(Of Position) = New Collection(Of Position)
                ' This outline uses DimSW instead of DimWid, so the cover width is set apart from
                ' the enclosure body width.
                positions1.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                positions1.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                positions1.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                positions1.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                positions1.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                Dim locCurve = New LineString3d(positions1)
                Dim box As Geometry3d = New Projection3d(CType(locCurve, ICurve), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                box.Transform(rotationMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox1") = box
            End If

            If DimSThk.Value * 0.25 > 0 Then
                ' The second cover box starts where the first ends, spanning −DimDep − DimSThk / 4
                ' to −DimDep − DimSThk / 2, which is −0.0809625 to −0.098425 with the defaults.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixCover * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim positions1 As Collection(Of Position) = New Collection(Of Position)
                ' Its outline is 70% of the cover width and enclosure length, 0.06223 by
                ' 0.090566875 with the defaults.
                positions1.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                positions1.Add(New Position(0, (DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                positions1.Add(New Position(0, (DimSW.Value * 0.7) / 2, (DimLen.Value * 0.7) / 2, False))
                positions1.Add(New Position(0, -(DimSW.Value * 0.7) / 2, (DimLen.Value * 0.7) / 2, False))
                positions1.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                Dim locCurve = New LineString3d(positions1)
                Dim box As Geometry3d = New Projection3d(CType(locCurve, ICurve), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                box.Transform(rotationMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox2") = box
            End If

            ' This guard also reduces to DimSThk > 0, and the cylinders are DimSThk / 2 long,
            ' 0.034925 with the defaults.
            If DimSThk.Value * 0.5 > 0 Then
                ' The X placement −DimDep − DimSThk / 2 is the outer face of SurfaceCoverBox2. Z =
                ' DimLen * 0.15 puts this cylinder 0.0194071875 from the centre with the defaults,
                ' and SurfaceCylinder2 uses the negated Z.
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, DimLen.Value * 0.15)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixCover * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                ' The radius is a tenth of DimLen, 0.012938125 with the defaults.
                Dim cylinder As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, DimSThk.Value * 0.5)
                cylinder.Transform(rotationMatrix)
                SimplePhysical.Outputs("SurfaceCylinder1") = cylinder
            End If

            If DimSThk.Value * 0.5 > 0 Then
                Dim translationVector As New Ingr.SP3D.Common.Middle.Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, -DimLen.Value * 0.15)
                Dim eulerAngleVector As New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                Dim rotationMatrix As Matrix4X4 = GetTransformationMatrix(translationVector, eulerAngleVector)
                rotationMatrix = translationMatrixCover * rotationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)


                Dim cylinder As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, DimSThk.Value * 0.5)
                cylinder.Transform(rotationMatrix)
                SimplePhysical.Outputs("SurfaceCylinder2") = cylinder
            End If

        Catch ex As System.Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so a
            ' geometry failure still reaches the caller.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Implement evaluation logic.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EvaluateAssembly()
        ' _equipment must be set first, because CreateCablePort1, CreateCablePort2 and both
        ' EvaluateCablePort methods read its part number and matrix.
        Try
            'EvaluateAssembly should compute inputs and outputs.
            _equipment = CType(Occurrence, Equipment)

            'Evaluate assembly outputs
            'The IsBehaviorControlledByUser is used to check for user changes to 
            'the output, and prevents the outputs from being over-written with the
            'default behavior.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Each output follows the same rule: create it when missing, recompute it when
                ' present and not under user control, and leave it alone when the user controls
                ' it. An output the user deleted is skipped entirely and not recreated.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' CanDeleteIndependently is set from the same user-control check, so an output
                ' becomes independently deletable exactly when the user controls its behaviour.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' The cable ports use the same rule as the datum point, and their creation relies on
            ' _equipment assigned above.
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

            ' This is called after all three outputs are handled, and its body in this class is
            ' empty.
            EvaluateWeightCG(Occurrence)

        Catch ex As System.Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds port 1 on the equipment with its catalog part number and sets its reference geometry
    ''' from the assembly output. It then places the port through EvaluateCablePort1, so creation
    ''' and re-evaluation share one placement.
    ''' </summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        'For CablePort

        Dim newCablePort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        'NOTE: You cannot rename the ports else the assumption Port 1 is majorFlowPort.
        newCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = newCablePort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Places port 1 in world space with the equipment matrix times the local transform used for
    ''' HubCylinder1, taking the product's origin as the location and its X axis as the port normal.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
        'Note: The constraint type can be modified during customization.
        cablePort.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        ' With the defaults the local point is (−0.01905, 0, 0.085328125), the hub end on the +Z
        ' side.
        Dim translationVector1 As New Ingr.SP3D.Common.Middle.Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        Dim eulerAngleVector1 As New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)
        ' The equipment matrix is multiplied in on every evaluation, so the port follows the
        ' equipment when it is moved or rotated.
        Dim m As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector1, eulerAngleVector1), Matrix4X4)
        cablePort.Location = m.Origin
        cablePort.NormalVector = m.XAxis
    End Sub

    ''' <summary>
    ''' This matches CreateCablePort1 except for port index 2 and its own output and evaluation
    ''' method.
    ''' </summary>
    Private Function CreateCablePort2() As Ingr.SP3D.Common.Middle.BusinessObject
        'For CablePort

        Dim newCablePort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        'NOTE: You cannot rename the ports else the assumption Port 1 is majorFlowPort.
        newCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = newCablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
        'Note: The constraint type can be modified during customization.
        cablePort.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        ' Port 2 differs from port 1 only in the negated Z, which is −0.085328125 with the
        ' defaults, the opposite hub end. The rotation, and so the normal relative to the
        ' equipment, is the same.
        Dim translationVector1 As New Ingr.SP3D.Common.Middle.Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim eulerAngleVector1 As New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)
        Dim m As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector1, eulerAngleVector1), Matrix4X4)
        cablePort.Location = m.Origin
        cablePort.NormalVector = m.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape at the origin and positions it through EvaluateDatumPoint1, the same
    ''' call EvaluateAssembly repeats on later evaluations.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim origin As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        Dim point1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), origin, False)
        Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = point1
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim point1 As Ingr.SP3D.Equipment.Middle.GenericShape = CType(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)
        'The SetChildPositionRelativeToParent method helps to maintain constant
        'orientation of the shape projection w.r.t the equipment center.
        Dim relativePoint As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        ' A relative point of (0, 0, 0) keeps the datum at the equipment's own origin.
        SetChildPositonRelativeToParent(point1, relativePoint)
    End Sub
    ''' <summary>
    ''' Returns the arctangent of d in radians, between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function


#Region "ICustomWeightCG Members"

    ''' <summary>
    ''' This method has no statements, so the call at the end of EvaluateAssembly computes no weight
    ''' or centre of gravity here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region


    ''' <summary>
    ''' Holds a flat copy of a pipe port definition's values, turning the enumerations and the NPD
    ''' object into plain numbers and strings.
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
        ''' Constructor.
        ''' </summary>
        ''' <param name="pipePortDef"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' Only a socket-weld termination keeps the flange projection and seating depth from
            ' the definition, and every other class gets zero for both.
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied for every
            ' class.
            If pipePortDef.TerminationClass = Ingr.SP3D.Common.Middle.PortTerminationClass.TBDSocketWeld Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If

            ' FlowDirection is converted to Long, so the field holds the enumeration's numeric
            ' value.
            Me.FlowDirection = CType(pipePortDef.FlowDirection, Long)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its numeric size and its unit string.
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
