' Builds a parametric equipment symbol: an enclosure body, a hub cylinder through it, two bolts,
' two mount plates and a surface cover, plus a datum point and two cable ports. The framework
' supplies the catalog part and thirteen dimension inputs. ConstructOutputs then builds each solid
' in the symbol's local frame and stores it under a name in the SimplePhysical aspect, while
' EvaluateAssembly creates or refreshes the datum point and the ports. Every placement goes
' through GetTransformationMatrix, which turns a translation and X/Y/Z angles into a 4x4 matrix.
' The ports are also multiplied by the equipment's own matrix, so they are placed in model
' coordinates; EvaluateAssembly must set _equipment before any port method runs.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The declared outputs below are only the datum point and the two ports; the solids are not
''' declared here and are added to SimplePhysical by key during construction.
''' </summary>
<CacheOption(CacheOptionType.WhenIdleWorkerThread), VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class EDSSRHThruFeedSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' The Occurrence cast to Equipment, assigned at the start of each EvaluateAssembly. The cable
    ''' port create and evaluate methods read its Part and Matrix, so they depend on that assignment
    ''' having run first.
    ''' </summary>
    Private _equipment As Equipment

#Region "Public Properties"
    ''' <summary>
    ''' The catalog part is input 1 and the dimensions follow from index 2 in the order below; each
    ''' attribute gives index, name, description and default value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    ''' <summary>
    ''' DimDep and DimInDep work as a pair: the body box is extruded by DimInDep and shifted so its
    ''' far face lands at -DimDep, leaving a gap of DimDep - DimInDep from the origin (0.009525 with
    ''' the defaults).
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    ''' <summary>
    ''' Used as both the bolt cylinder length and the mount box thickness, so it gates the two
    ''' bolts.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0555625)> Public DimSThk As InputDouble
    ''' <summary>
    ''' Besides the surface cover width, this sets the mount box width together with DimHubD and the
    ''' Y band of the extruded solid and the second cover box.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble
#End Region

#Region "Public Outputs"
    ''' <summary>
    ''' Filled by CreateDatumPoint1 at the local origin and kept there by EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), _
         CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Optional)> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Placed by EvaluateCablePort1 at the positive-Z end of the hub; the orientation property is
    ''' read-only to the user.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), _
         CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.UserReadOnly)> _
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Placed by EvaluateCablePort2, the mirror of CablePort1 at the negative-Z end of the hub.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2"), _
         CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.UserReadOnly)> _
    Public CablePort2 As AssemblyOutput
#End Region

#Region "Public Aspects"
    ''' <summary>
    ''' Receives the solids built in ConstructOutputs under keys such as "BodyBox1"; a piece whose
    ''' size test fails is simply not added.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region

#Region "GetTransformationMatrix"
    ''' <summary>
    ''' Builds a rigid transform. Half-angle sines and cosines of the X, Y and Z angles give a unit
    ''' quaternion, which is expanded into rotation entries 0-10. Entries 12-14 take the translation
    ''' and 15 is 1, so entries 0-2, 4-6 and 8-10 hold the images of the X, Y and Z axes.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim sineHP As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosineHP As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sineHH As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosineHH As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sineHB As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosineHB As Double = System.Math.Cos(eulerAngles.X / 2)
        ' These two products appear in both the X and W terms, so they are computed once.
        Dim cosineHPHH As Double = cosineHP * cosineHH
        Dim sineHPHH As Double = sineHP * sineHH
        ' Example with angles (0, π, 0): the half Y angle π/2 gives qy = 1 and qx = qz = qw = 0.
        ' Entries 0 and 10 become -1 and entry 5 becomes 1, a half turn about Y that maps X to -X
        ' and Z to -Z; most solids below use it to extend in -X.
        Dim quaternionX As Double = sineHB * cosineHPHH - cosineHB * sineHPHH
        Dim quaternionY As Double = (cosineHB * sineHP * cosineHH) + (sineHB * cosineHP * sineHH)
        Dim quaternionZ As Double = (cosineHB * cosineHP * sineHH) - (sineHB * sineHP * cosineHH)
        Dim quaternionW As Double = (cosineHB * cosineHPHH) + (sineHB * sineHPHH)
        Dim transformationMatrix As New Matrix4X4
        ' With angles (0, π/2, 0), qy = qw = √2/2, entry 2 = -1 and entry 8 = 1, so X maps to -Z
        ' and Z maps to X; -π/2 flips both signs. With (0, 0, π/2), qz = qw = √2/2, entry 1 = 1
        ' and entry 4 = -1, so X maps to Y and Y maps to -X.
        transformationMatrix.SetIndexValue(0, (quaternionW * quaternionW) + (quaternionX * quaternionX) - (quaternionY * quaternionY) - (quaternionZ * quaternionZ))
        transformationMatrix.SetIndexValue(1, (2 * quaternionX * quaternionY) + (2 * quaternionW * quaternionZ))
        transformationMatrix.SetIndexValue(2, (2 * quaternionX * quaternionZ) - (2 * quaternionW * quaternionY))
        ' Zeros in entries 3, 7 and 11 and a 1 in entry 15 keep the matrix affine, so points are
        ' rotated and then moved by the translation.
        transformationMatrix.SetIndexValue(3, 0.0)
        transformationMatrix.SetIndexValue(4, (2 * quaternionX * quaternionY) - (2 * quaternionW * quaternionZ))
        transformationMatrix.SetIndexValue(5, (quaternionW * quaternionW) - (quaternionX * quaternionX) + (quaternionY * quaternionY) - (quaternionZ * quaternionZ))
        transformationMatrix.SetIndexValue(6, (2 * quaternionY * quaternionZ) + (2 * quaternionW * quaternionX))
        transformationMatrix.SetIndexValue(7, 0.0)
        transformationMatrix.SetIndexValue(8, (2 * quaternionX * quaternionZ) + (2 * quaternionW * quaternionY))
        transformationMatrix.SetIndexValue(9, (2 * quaternionY * quaternionZ) - (2 * quaternionW * quaternionX))
        transformationMatrix.SetIndexValue(10, (quaternionW * quaternionW) - (quaternionX * quaternionX) - (quaternionY * quaternionY) + (quaternionZ * quaternionZ))
        transformationMatrix.SetIndexValue(11, 0.0)
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1.0)

        Return (transformationMatrix)
    End Function
#End Region

#Region "Construct Outputs"
    ''' <summary>
    ''' Each solid is built around the origin and then moved by its own transform. Most pieces sit
    ''' inside a positive-size test, and a piece whose test fails is left out of the aspect while
    ''' the rest are still built.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As SymbolGeometryHelper = New SymbolGeometryHelper()
            Dim translation As Vector
            Dim angles As Vector
            Dim geom As Geometry3d
            Dim transformationMatrix, matPRot, matPRot2 As New Matrix4X4
            Dim myList As List(Of Position)
            Dim myCollection As Collection(Of Position)
            'Body Box 1
            If (DimDep.Value - (DimDep.Value - DimInDep.Value) > 0) Then
                ' Trace: the rectangle is extruded along +X to x in [0, DimInDep]. The half turn
                ' about Y maps that to [-DimInDep, 0], and this shift moves it to [-DimDep,
                ' -(DimDep - DimInDep)]; with the defaults that is [-0.0777875, -0.009525].
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                angles = New Vector(0.0, System.Math.PI, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)

                ' The helper's active matrix is reset to a fresh matrix before every piece, so
                ' each placement comes only from that piece's own geom.Transform call.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                myCollection = New Collection(Of Position)
                ' A closed rectangle in the x = 0 plane, Y within ±DimWid/2 and Z within
                ' ±DimLen/2; the fifth point repeats the first to close the outline.
                myCollection.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                myCollection.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                myCollection.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                myCollection.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                myCollection.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))

                geom = New Projection3d(New LineString3d(myCollection), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                geom.Transform(transformationMatrix)

                SimplePhysical.Outputs("BodyBox1") = geom
            End If

            'Hub Cylinder 1
            If (DimLen.Value + 2 * DimHubH.Value > 0) Then
                translation = New Vector(-DimHubDist.Value, 0.0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                angles = New Vector(0.0, System.Math.PI / 2, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + 2 * DimHubH.Value)
                geom.Transform(transformationMatrix)
                SimplePhysical.Outputs("HubCylinder1") = geom
            End If

            ' Zero translation and zero angles give qw = 1, so matPRot is the identity, and
            ' multiplying by it in the bolt and mount steps leaves their matrices unchanged.
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)

            'Bolt 1
            If (DimMThk.Value > 0) Then
                ' The two bolts sit at diagonally opposite corners, (±DimBoltH, ±DimBoltV/2), each
                ' with radius DimBoltDia/2 and length DimMThk; both need DimMThk > 0.
                translation = New Vector(0.0, DimBoltH.Value, DimBoltV.Value / 2)
                angles = New Vector(0.0, System.Math.PI, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geom.Transform(transformationMatrix)
                SimplePhysical.Outputs("Bolt1") = geom
            End If

            'Bolt 2
            If (DimMThk.Value > 0) Then
                translation = New Vector(0.0, -DimBoltH.Value, -DimBoltV.Value / 2)
                angles = New Vector(0.0, System.Math.PI, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geom.Transform(transformationMatrix)
                SimplePhysical.Outputs("Bolt2") = geom
            End If

            'Mount Box 1
            If (DimHubH.Value * 1.25 > 0) Then
                translation = New Vector(-DimMThk.Value / 2, DimSW.Value / 4 - DimHubD.Value * 1.25 / 4, DimLen.Value / 2 + DimHubH.Value)
                angles = New Vector(0.0, System.Math.PI / 2, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                myCollection = New System.Collections.ObjectModel.Collection(Of Position)()
                ' The half-width is (DimSW/2 + 1.25·DimHubD/2)/2, which is 0.02619375 with the
                ' defaults, and the Z extent is ±DimMThk/2, which becomes the X thickness after
                ' rotation.
                myCollection.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))

                geom = New Projection3d(New LineString3d(myCollection), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                geom.Transform(transformationMatrix)

                SimplePhysical.Outputs("MountBox1") = geom
            End If

            'Mount Box 2
            If (DimHubH.Value * 1.25 > 0) Then
                ' Mirrors Mount Box 1 through the origin. Y and Z offsets are negated, and -π/2
                ' sends the extrusion to +Z, starting from -DimLen/2 - DimHubH.
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                angles = New Vector(0.0, -System.Math.PI / 2, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                myCollection = New System.Collections.ObjectModel.Collection(Of Position)()
                myCollection.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                myCollection.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))

                geom = New Projection3d(New LineString3d(myCollection), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                geom.Transform(transformationMatrix)

                SimplePhysical.Outputs("MountBox2") = geom
            End If

            ' Also the identity, for the same reason as matPRot, so the cover pieces are placed by
            ' their own matrices alone.
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)

            'Extruded Solid 1
            If (DimSW.Value * 0.2 > 0) Then
                ' The π/2 turn about Z maps the profile's X to +Y and its Y to -X. The extrusion
                ' therefore spans y from -0.5·DimSW to -0.3·DimSW and z from -0.35·DimLen to 0.
                ' The triangle's tip reaches 0.2·DimSThk further in -X, from -DimDep - 0.8·DimSThk
                ' to -DimDep - DimSThk.
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.8, -DimSW.Value * 0.5, -DimLen.Value * 0.7 / 2)
                angles = New Vector(0.0, 0.0, System.Math.PI / 2)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot2 * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                myCollection = New System.Collections.ObjectModel.Collection(Of Position)()
                myCollection.Add(New Position(0, 0, 0))
                ' The middle vertex sits 0.2·DimSThk out in Y and sin(π/4)·0.2·DimSThk up in Z;
                ' the last point repeats the first to close the triangle.
                myCollection.Add(New Position(0, DimSThk.Value * 0.2, System.Math.Sin(System.Math.PI / 4) * (DimSThk.Value * 0.2)))
                myCollection.Add(New Position(0, 0, DimLen.Value * 0.7 / 2))
                myCollection.Add(New Position(0, 0, 0))

                geom = New Projection3d(New LineString3d(myCollection), New Vector(1, 0, 0), DimSW.Value * 0.2, True)
                geom.Transform(transformationMatrix)

                SimplePhysical.Outputs("ExtrudedSolid1") = geom
            End If

            'Surface Cover Box 1
            If (DimSThk.Value * 0.25 > 0) Then
                ' Extruded by 0.25·DimSThk and turned by π about Y, this box spans x from -DimDep
                ' to -DimDep - 0.25·DimSThk, directly against the body box's far face.
                translation = New Vector(-DimDep.Value, 0.0, 0.0)
                angles = New Vector(0.0, System.Math.PI, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot2 * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                myCollection = New System.Collections.ObjectModel.Collection(Of Position)()
                myCollection.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                myCollection.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                myCollection.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                myCollection.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                myCollection.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                geom = New Projection3d(New LineString3d(myCollection), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                geom.Transform(transformationMatrix)

                SimplePhysical.Outputs("SurfaceCoverBox1") = geom
            End If

            'Surface Cover Box 2
            If (DimSThk.Value * 0.55 > 0) Then
                ' Trace: the Y centre is 0.1·DimSW - 0.5·DimSW = -0.4·DimSW with half-width
                ' 0.1·DimSW, giving the same [-0.5·DimSW, -0.3·DimSW] band as the extruded solid.
                ' In X it runs from -DimDep - 0.25·DimSThk to -DimDep - 0.8·DimSThk, which is
                ' where the extruded solid starts.
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, DimSW.Value * 0.2 / 2 - DimSW.Value * 0.5, 0.0)
                angles = New Vector(0.0, System.Math.PI, 0.0)
                transformationMatrix = GetTransformationMatrix(translation, angles)
                transformationMatrix = matPRot2 * transformationMatrix

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                myCollection = New System.Collections.ObjectModel.Collection(Of Position)()
                myCollection.Add(New Position(0, -(DimSW.Value * 0.2) / 2, -(DimLen.Value * 0.7) / 2, False))
                myCollection.Add(New Position(0, DimSW.Value * 0.2 / 2, -(DimLen.Value * 0.7) / 2, False))
                myCollection.Add(New Position(0, DimSW.Value * 0.2 / 2, DimLen.Value * 0.7 / 2, False))
                myCollection.Add(New Position(0, -(DimSW.Value * 0.2) / 2, DimLen.Value * 0.7 / 2, False))
                myCollection.Add(New Position(0, -(DimSW.Value * 0.2) / 2, -(DimLen.Value * 0.7) / 2, False))

                geom = New Projection3d(New LineString3d(myCollection), New Vector(1, 0, 0), DimSThk.Value * 0.55, True)
                geom.Transform(transformationMatrix)

                SimplePhysical.Outputs("SurfaceCoverBox2") = geom
            End If
            'Surface Cover Prism 1
            Dim flagBottom As Boolean
            ' Unlike the other pieces, the prism has no size test and is always written to the
            ' aspect; flagBottom is passed as the last CreateTrapezoid argument.
            flagBottom = True
            translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0.0, 0.0)
            angles = New Vector(0.0, System.Math.PI, 0.0)
            transformationMatrix = GetTransformationMatrix(translation, angles)
            transformationMatrix = matPRot2 * transformationMatrix

            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

            geom = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.6, DimLen.Value * 0.75, DimSW.Value * 0.5, DimLen.Value * 0.7, DimSThk.Value * 0.55, flagBottom)
            ' The literal has one 1 in each axis group and no translation. With the entry layout
            ' of GetTransformationMatrix it maps X to Y, Y to Z and Z to X, reorienting the
            ' trapezoid before it is combined with the half turn about Y and the shift to -DimDep
            ' - 0.25·DimSThk.
            geom.Transform(transformationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("SurfaceCoverPrism1") = geom

            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)

            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)

            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)

            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)

            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)

            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot = GetTransformationMatrix(translation, angles)
            translation = New Vector(0.0, 0.0, 0.0)
            angles = New Vector(0.0, 0.0, 0.0)
            matPRot2 = GetTransformationMatrix(translation, angles)
            'Throw Exception. Any Errors or exceptions should be reported to the console
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so the
            ' caller sees the failure unchanged.
            Throw
        End Try
    End Sub
#End Region

#Region "Evaluate"
    ''' <summary>
    ''' Runs the same create-or-refresh pattern for the datum point and each cable port, then calls
    ''' EvaluateWeightCG with the occurrence.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' DirectCast raises InvalidCastException if the occurrence is not Equipment. This line
            ' must come before the port blocks, because they read _equipment.
            _equipment = DirectCast(Occurrence, Equipment)

            ' ------------------------------
            ' Datum Point 1
            ' ------------------------------
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' ------------------------------
            ' CablePort1 
            ' ------------------------------
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' ------------------------------
            ' CablePort2 
            ' ------------------------------
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            EvaluateWeightCG(Occurrence)
            'Throw Exception. Any Errors or exceptions should be reported to the console
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Outputs: Cable Ports"
    'Cable Port 1 Output Creation
    Private Function CreateCablePort1() As BusinessObject
        ' The port is constructed with the equipment's part number, port index 1 and the equipment
        ' as parent, then placed by EvaluateCablePort1 before being returned as the output.
        Dim newPort As Ingr.SP3D.Equipment.Middle.CablePort
        newPort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        newPort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim bo As BusinessObject
        bo = newPort
        EvaluateCablePort1(bo)
        Return bo

    End Function

    'Cable Port 1 Output Evaluation
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Recomputes placement on every evaluation: a local transform at the hub end is combined
        ' with the equipment matrix, and the port takes the origin and X axis of the result.
        Dim port As Ingr.SP3D.Equipment.Middle.CablePort
        Dim translation As Vector
        Dim angles As Vector
        Dim transformationMatrix As Matrix4X4

        port = businessObject
        ' The placement type is set again on each evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = PortPlacementType.PL_PLACE_ON_SURFACE_LATERAL

        ' With the defaults this is (-0.01905, 0, 0.085328125), the positive-Z end of the hub
        ' cylinder.
        translation = New Vector(-DimHubDist.Value, 0.0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        angles = New Vector(0.0, System.Math.PI / 2, 0.0)
        transformationMatrix = GetTransformationMatrix(translation, angles)
        ' Multiplying by the equipment matrix turns the local placement into model coordinates, so
        ' the port follows the equipment when it moves or rotates.
        transformationMatrix = _equipment.Matrix * transformationMatrix

        port.Location = transformationMatrix.Origin
        ' Before the equipment matrix is applied, the π/2 Y turn makes entries 0-2 equal (0, 0,
        ' -1), so the normal comes from that rotated X axis.
        port.NormalVector = transformationMatrix.XAxis
    End Sub
    'Cable Port 2 Output Creation
    Private Function CreateCablePort2() As BusinessObject
        ' Same as CreateCablePort1 but with port index 2, placed by EvaluateCablePort2.
        Dim newPort As Ingr.SP3D.Equipment.Middle.CablePort
        newPort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        newPort.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim bo As BusinessObject
        bo = newPort
        EvaluateCablePort2(bo)
        Return bo

    End Function

    'Cable Port 2 Output Evaluation
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As Ingr.SP3D.Equipment.Middle.CablePort
        Dim translation As Vector
        Dim angles As Vector
        Dim transformationMatrix As Matrix4X4

        port = businessObject
        port.PortConstraint.PortPlacementType = PortPlacementType.PL_PLACE_ON_SURFACE_LATERAL

        ' Only the Z sign differs from port 1: with the defaults the point is (-0.01905, 0,
        ' -0.085328125). The angles are the same, so both ports share one normal direction.
        translation = New Vector(-DimHubDist.Value, 0.0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        angles = New Vector(0.0, System.Math.PI / 2, 0.0)
        transformationMatrix = GetTransformationMatrix(translation, angles)
        transformationMatrix = _equipment.Matrix * transformationMatrix

        port.Location = transformationMatrix.Origin
        port.NormalVector = transformationMatrix.XAxis
    End Sub

#End Region

#Region "Outputs: Aspect"
    ''' <summary>
    ''' Creates a datum shape named DatumPoint1 at the local origin with the X-axis direction, then
    ''' runs the same evaluation used on later refreshes.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim location As Position = New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.Is_X_Axis, location, False)

        Dim bo As BusinessObject = shape
        EvaluateDatumPoint1(bo)
        Return bo
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' A zero position is passed to SetChildPositonRelativeToParent on every evaluation, so the
        ' datum stays at the parent's origin.
        Dim shape As GenericShape = businessObject
        Dim childPosition As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(shape, childPosition)
    End Sub


#End Region

#Region "Weight and CG"
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

    ''' <summary>
    ''' Flattens a PipePortDef into plain public fields, copied once in the constructor.
    ''' FlangeProjection and SeatingDepth are derived by termination class rather than copied
    ''' directly.
    ''' </summary>
    Private Class PipingPort
        Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            ' Need to check/calculate if FlangeProjection is default value.
            '   FlangeProjection = MARS property which is not defined by customer facing piping UI.
            '   Mapping:
            '       IF TerminationClass == FLANGED THEN
            '           FlangeProjection = FlangeProjectionOrSocketOffset (MARS)
            '               SeatingDepth = SeatingOrGrooveOrSocketDepth (MARS)
            '       ELSE
            '           FlangeProjection = 0
            '               SeatingDepth = 0
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            ' See Mapping
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            If pipePortDef.TerminationClass = 5 Then   ' PortTerminationClass.FLANGE
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset        ' See Mapping
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth             ' See Mapping
            Else
                FlangeProjection = 0.0                                              ' See Mapping
                SeatingDepth = 0.0                                                  ' See Mapping
            End If
            FlowDirection = pipePortDef.FlowDirection
            ' The source's Id property lands in the ID field.
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal size and its units come from the NPD property and are stored as two
            ' separate fields.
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

        ''' <summary>
        ''' All fields are public and filled only by the constructor; apart from the two marked
        ''' derived fields, each mirrors the PipePortDef property of the same meaning.
        ''' </summary>
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double                       '*** See Sub New() ***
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
        Public SeatingDepth As Double                          '*** See Sub New() ***
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Long
        Public TerminationSubClass As Long
        Public WallThicknessOrGrooveSetback As Double
    End Class


End Class
