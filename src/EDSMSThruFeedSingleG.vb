' Defines an equipment symbol whose physical aspect is a rectangular enclosure with a hub
' cylinder, two mount boxes, two bolts and a layered surface cover, and whose assembly outputs are
' a datum point and two cable ports. ConstructOutputs builds each solid from the input dimensions,
' places it with a matrix from GetTransformationMatrix, and stores it by name in the
' SimplePhysical aspect. EvaluateAssembly runs separately. It first caches the occurrence as the
' equipment, then creates or re-evaluates the datum point and each cable port, and those methods
' read that cached equipment's part and placement matrix. The cable ports reuse the hub cylinder's
' local origin and angles, so the port positions move with the hub as the dimensions change.
Imports System
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Most geometry outputs below are added by name only when an input test passes, while the prism is
''' added unconditionally, so the set of named outputs depends on the input values.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class EDSMSThruFeedSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Cached from Occurrence at the start of EvaluateAssembly. CreateCablePort1/2 and
    ''' EvaluateCablePort1/2 read its part number and placement matrix, so they must only run after
    ''' that assignment.
    ''' </summary>
    Private _equipment As Equipment

    '=====================================================
    ' Input properties for Assembly
    '=====================================================
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Each input declares its index, name, description and default, and the geometry reads the
    ''' current value through .Value. The worked numbers in later comments use these defaults.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble

    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble

    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble

    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble

    <InputDouble(6, "DimHubD", "Hub Diameter", 0.01905)>
    Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.022225)>
    Public DimHubDist As InputDouble

    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble

    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble

    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble

    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0508)>
    Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)>
    Public DimWid As InputDouble

    '=========================================
    'Outputs for Assembly
    '=========================================
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    '=========================================
    'Output Ports for Assembly
    '=========================================
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Each cable port output is created and re-evaluated in EvaluateAssembly by its own
    ''' Create/Evaluate pair, and the two pairs place the ports at opposite signs of z.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    '=========================================
    'Aspects of Assembly
    '=========================================
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Builds a 4×4 placement from a translation and X, Y, Z rotation angles in radians. The
    ''' half-angle sines and cosines form a unit quaternion (q0 scalar, q1–q3 vector), the
    ''' quaternion fills the rotation elements 0–10, and the translation fills 12–14. Example:
    ''' angles (0, π, 0) give q2 = 1 and the others 0, so elements 0, 5 and 10 become −1, 1 and −1
    ''' and the rest 0, a half turn about Y that negates X and Z. Angles (0, 0, 0) give q0 = 1, a
    ''' pure translation. Returns Object, so callers cast the result back to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        Dim sinYOverTwo As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosYOverTwo As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinZOverTwo As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosZOverTwo As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinXOverTwo As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosXOverTwo As Double = Math.Cos(eulerAngles.X / 2)
        Dim cosYOverTwoTimesCosZOverTwo As Double = cosYOverTwo * cosZOverTwo
        Dim sinYOverTwoTimesSinZOverTwo As Double = sinYOverTwo * sinZOverTwo
        Dim q1 As Double = sinXOverTwo * cosYOverTwoTimesCosZOverTwo - cosXOverTwo * sinYOverTwoTimesSinZOverTwo '// Create the quarternion formula
        Dim q2 As Double = cosXOverTwo * sinYOverTwo * cosZOverTwo + sinXOverTwo * cosYOverTwo * sinZOverTwo
        Dim q3 As Double = cosXOverTwo * cosYOverTwo * sinZOverTwo - sinXOverTwo * sinYOverTwo * cosZOverTwo
        Dim q0 As Double = cosXOverTwo * cosYOverTwoTimesCosZOverTwo + sinXOverTwo * sinYOverTwoTimesSinZOverTwo

        Dim matrix As Matrix4X4 = New Matrix4X4()

        ' These are quaternion-to-rotation terms. For angles (0, π/2, 0), q0 = q2 ≈ 0.7071 and q1
        ' = q3 = 0, so elements 0–2 become (0, 0, −1), 4–6 become (0, 1, 0) and 8–10 become (1, 0,
        ' 0).
        matrix.SetIndexValue(0, q0 * q0 + q1 * q1 - q2 * q2 - q3 * q3)
        matrix.SetIndexValue(1, (2 * q1 * q2) + (2 * q0 * q3))
        matrix.SetIndexValue(2, (2 * q1 * q3) - (2 * q0 * q2))
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * q1 * q2) - (2 * q0 * q3))
        matrix.SetIndexValue(5, q0 * q0 - q1 * q1 + q2 * q2 - q3 * q3)
        matrix.SetIndexValue(6, (2 * q2 * q3) + (2 * q0 * q1))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * q1 * q3) + (2 * q0 * q2))
        matrix.SetIndexValue(9, (2 * q2 * q3) - (2 * q0 * q1))
        matrix.SetIndexValue(10, q0 * q0 - q1 * q1 - q2 * q2 + q3 * q3)
        matrix.SetIndexValue(11, 0)
        ' The translation occupies elements 12–14, element 15 is 1, and elements 3, 7 and 11 stay
        ' 0, giving an affine transform with no scaling.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function
    '-------------------------------------------------
    ' ConstructOutputs
    '-------------------------------------------------
    Protected Overrides Sub ConstructOutputs()

        ' Use this method to construct the symbol's geometry outputs.

        ' Geometry outputs are defined by AspectOutputDefinitions as children of physical aspect definitions.  All geometric outputs must be associated with an aspect output
        ' definition in order to support an interface.  As such, use the SetAspectOutputOnGeometryOutputs method on the symbol geometry helper in order to construct geometry
        ' outputs and set the appropriate aspect on the geometry
        Try
            ' -------------------------------------------------------------------------
            ' Geometry Outputs Construction
            ' -------------------------------------------------------------------------
            Dim symbolGeomHelper As SymbolGeometryHelper
            ' One helper serves every cylinder and the trapezoid below. Its active matrix is reset
            ' before each primitive, and each solid is then placed by its own Transform call.
            symbolGeomHelper = New SymbolGeometryHelper()

            Dim transformationOrigin As Vector
            Dim eulerAngles As Vector
            Dim aspectOutput As AspectOutputDefinition

            '=====================================================
            '                    PHYSICAL ASPECT
            '=====================================================
            Dim currentMatrix As Matrix4X4 = New Matrix4X4()
            ' bodyMatrix is reused. It first holds the placement of the body box and the hub, then
            ' is reset at the parent-frame step to the zero-angle, zero-offset placement that the
            ' bolts and mount boxes are multiplied by.
            Dim bodyMatrix As Matrix4X4 = New Matrix4X4()
            ' Plays the same parent role for the three surface cover parts that bodyMatrix plays
            ' for the mount parts.
            Dim surfaceMatrix As Matrix4X4 = New Matrix4X4()

            ' These half-dimension locals are shared by every block below and overwritten in each
            ' one, so each block must assign them before building its profile. In the body box
            ' block, halfInDepDim and halfDepDim are assigned DimInDep and DimDep unhalved.
            Dim halfLenDim As Double
            Dim halfWidDim As Double
            Dim halfInDepDim As Double
            Dim halfDepDim As Double

            'Body Box Body
            If DimInDep.Value > 0 Then
                transformationOrigin = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                bodyMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim pos1 As Position
                Dim pos2 As Position
                Dim pos3 As Position
                Dim pos4 As Position
                Dim lineString As LineString3d
                Dim positions As Collection(Of Position) = New Collection(Of Position)()

                halfLenDim = DimLen.Value / 2
                halfWidDim = DimWid.Value / 2
                halfInDepDim = DimInDep.Value
                halfDepDim = DimDep.Value

                ' The profile is a closed rectangle in the x = 0 plane, DimWid across y and DimLen
                ' along z, centred on the origin. The first corner is added again at the end so
                ' that the line string closes.
                pos1 = New Position(0, -halfWidDim, -halfLenDim, False)
                positions.Add(pos1)
                pos2 = New Position(0, halfWidDim, -halfLenDim, False)
                positions.Add(pos2)
                pos3 = New Position(0, halfWidDim, halfLenDim, False)
                positions.Add(pos3)
                pos4 = New Position(0, -halfWidDim, halfLenDim, False)
                positions.Add(pos4)
                pos1 = New Position(0, -halfWidDim, -halfLenDim, False)
                positions.Add(pos1)

                lineString = New LineString3d(positions)
                ' Extrudes the profile along +X by DimInDep; the placement matrix is applied
                ' afterwards.
                Dim Body As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), halfInDepDim, True)
                Body.Transform(bodyMatrix)

                SimplePhysical.Outputs("BodyBox1") = Body
            End If


            'Hub Cylinder number 1
            If (DimLen.Value) + (2 * DimHubH.Value) > 0 Then
                transformationOrigin = New Vector(-DimHubDist.Value, 0, ((DimLen.Value) + (2 * DimHubH.Value)) / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                bodyMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim Hub As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, (DimLen.Value) + (2 * DimHubH.Value))
                Hub.Transform(bodyMatrix)

                SimplePhysical.Outputs("HubCylinder1") = Hub
            End If

            'Parent frame of reference for mount bottom and surface cover
            transformationOrigin = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            bodyMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

            '=====================================================
            ' MountBottom: Common
            '-----------------------------------------------------
            If DimMThk.Value > 0 Then
                transformationOrigin = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                'Multipliy by the mount bottom matrix
                currentMatrix = bodyMatrix * currentMatrix

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim Bolt1 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                Bolt1.Transform(currentMatrix)

                SimplePhysical.Outputs("Bolt1") = Bolt1
            End If
            ' Uses the same test as the first bolt, so both bolts appear or vanish together.
            If DimMThk.Value > 0 Then
                transformationOrigin = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                'Multiply by the mount bottom port matrix
                currentMatrix = bodyMatrix * currentMatrix

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim Bolt2 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                Bolt2.Transform(currentMatrix)

                SimplePhysical.Outputs("Bolt2") = Bolt2
            End If

            'Mount Box
            If DimHubH.Value * 1.5 > 0 Then
                transformationOrigin = New Vector(-DimMThk.Value / 2, (DimSW.Value - (DimHubD.Value * 1.5)) / 4, (DimLen.Value / 2) + DimHubH.Value)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                'Multiply by the mount bottom port matrix
                currentMatrix = bodyMatrix * currentMatrix

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim pos1 As Position
                Dim pos2 As Position
                Dim pos3 As Position
                Dim pos4 As Position
                Dim lineString As LineString3d
                Dim positions As Collection(Of Position) = New Collection(Of Position)()

                halfWidDim = DimMThk.Value / 2
                halfDepDim = ((DimSW.Value + (DimHubD.Value * 1.5)) / 2) / 2
                pos1 = New Position(0, -halfDepDim, -halfWidDim, False)
                positions.Add(pos1)
                pos2 = New Position(0, halfDepDim, -halfWidDim, False)
                positions.Add(pos2)
                pos3 = New Position(0, halfDepDim, halfWidDim, False)
                positions.Add(pos3)
                pos4 = New Position(0, -halfDepDim, halfWidDim, False)
                positions.Add(pos4)
                pos1 = New Position(0, -halfDepDim, -halfWidDim, False)
                positions.Add(pos1)

                lineString = New LineString3d(positions)
                Dim MountBox As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimHubH.Value * 1.5, True)
                MountBox.Transform(currentMatrix)

                SimplePhysical.Outputs("MountBox1") = MountBox
            End If
            ' Mirrors the first mount box: the y and z offsets are negated and the quarter turn is
            ' reversed to −π/2. With defaults this places the box at z = −0.085328125.
            If DimHubH.Value * 1.5 > 0 Then
                transformationOrigin = New Vector(-DimMThk.Value / 2, -(DimSW.Value - (DimHubD.Value * 1.5)) / 4, (-(DimLen.Value / 2)) - DimHubH.Value)
                eulerAngles = New Vector(0, -Math.PI / 2, 0)
                currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                'Multiply by the mount bottom port matrix
                currentMatrix = bodyMatrix * currentMatrix

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim pos1 As Position
                Dim pos2 As Position
                Dim pos3 As Position
                Dim pos4 As Position
                Dim lineString As LineString3d
                Dim positions As Collection(Of Position) = New Collection(Of Position)()

                halfWidDim = DimMThk.Value / 2
                halfDepDim = ((DimSW.Value + (DimHubD.Value * 1.5)) / 2) / 2
                pos1 = New Position(0, -halfDepDim, -halfWidDim, False)
                positions.Add(pos1)
                pos2 = New Position(0, halfDepDim, -halfWidDim, False)
                positions.Add(pos2)
                pos3 = New Position(0, halfDepDim, halfWidDim, False)
                positions.Add(pos3)
                pos4 = New Position(0, -halfDepDim, halfWidDim, False)
                positions.Add(pos4)
                pos1 = New Position(0, -halfDepDim, -halfWidDim, False)
                positions.Add(pos1)

                lineString = New LineString3d(positions)
                Dim MountBox As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimHubH.Value * 1.5, True)
                MountBox.Transform(currentMatrix)

                SimplePhysical.Outputs("MountBox2") = MountBox
            End If

            'Parent frame of reference for surface covers
            transformationOrigin = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

            'Surface Cover Box
            If DimSThk.Value * 0.25 > 0 Then
                transformationOrigin = New Vector(-DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                'Multiply by the mount surface matrix
                currentMatrix = surfaceMatrix * currentMatrix

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim pos1 As Position
                Dim pos2 As Position
                Dim pos3 As Position
                Dim pos4 As Position
                Dim lineString As LineString3d
                Dim positions As Collection(Of Position) = New Collection(Of Position)()

                halfLenDim = DimLen.Value / 2
                halfWidDim = DimSW.Value / 2

                pos1 = New Position(0, -halfWidDim, -halfLenDim, False)
                positions.Add(pos1)
                pos2 = New Position(0, halfWidDim, -halfLenDim, False)
                positions.Add(pos2)
                pos3 = New Position(0, halfWidDim, halfLenDim, False)
                positions.Add(pos3)
                pos4 = New Position(0, -halfWidDim, halfLenDim, False)
                positions.Add(pos4)
                pos1 = New Position(0, -halfWidDim, -halfLenDim, False)
                positions.Add(pos1)

                lineString = New LineString3d(positions)
                Dim CoverBox As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                CoverBox.Transform(currentMatrix)

                SimplePhysical.Outputs("SurfaceCoverBox1") = CoverBox
            End If
            ' The outer cover layer is 10% of DimLen by 60% of DimSW and 0.1 × DimSThk thick,
            ' starting at x = −(DimDep + 0.9 × DimSThk). With defaults it runs from −0.1235075 to
            ' −0.1285875, so its outer face lies a full DimSThk beyond −DimDep.
            If DimSThk.Value * 0.1 > 0 Then
                transformationOrigin = New Vector(-DimDep.Value - (DimSThk.Value * 0.9), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

                'Multiply by the mount surface matrix
                currentMatrix = surfaceMatrix * currentMatrix

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                Dim pos1 As Position
                Dim pos2 As Position
                Dim pos3 As Position
                Dim pos4 As Position
                Dim lineString As LineString3d
                Dim positions As Collection(Of Position) = New Collection(Of Position)()

                halfLenDim = (DimLen.Value * 0.1) / 2
                halfWidDim = (DimSW.Value * 0.6) / 2

                pos1 = New Position(0, -halfWidDim, -halfLenDim, False)
                positions.Add(pos1)
                pos2 = New Position(0, halfWidDim, -halfLenDim, False)
                positions.Add(pos2)
                pos3 = New Position(0, halfWidDim, halfLenDim, False)
                positions.Add(pos3)
                pos4 = New Position(0, -halfWidDim, halfLenDim, False)
                positions.Add(pos4)
                pos1 = New Position(0, -halfWidDim, -halfLenDim, False)
                positions.Add(pos1)

                lineString = New LineString3d(positions)
                Dim CoverBox As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimSThk.Value * 0.1, True)
                CoverBox.Transform(currentMatrix)

                SimplePhysical.Outputs("SurfaceCoverBox2") = CoverBox
            End If

            'Surface Cover Prism 
            Dim useSymmetricalTrapz As Boolean = True
            transformationOrigin = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            currentMatrix = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

            'Multiply by the mount surface matrix
            currentMatrix = surfaceMatrix * currentMatrix

            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

            ' The four size arguments are 0.7 × DimSW, 0.7 × DimLen, 0.7 × DimSW and 0.4 × DimLen,
            ' so only the length term differs between the two pairs. With defaults that is
            ' 0.090566875 against 0.0517525.
            Dim Prism As Geometry3d = symbolGeomHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, useSymmetricalTrapz)
            ' The fixed matrix has 0/1 entries that permute the coordinate axes, with rows
            ' (0,1,0), (0,0,1) and (1,0,0), and no translation. It reorients the trapezoid's own
            ' axes and is combined with the placement, so both are applied in one Transform call.
            Prism.Transform(currentMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("SurfaceCoverPrism1") = Prism

        Catch ex As Exception

            ' Rethrows the original exception with its stack trace intact, so the caller sees the
            ' library's own error.
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Runs the same create-or-update pattern for each output. An output the user deleted is
    ''' skipped, one with no object yet is created, and any other is re-evaluated unless the user
    ''' has taken over its behaviour. Independent deletion is then allowed only when the output is
    ''' user-controlled. The datum point goes first, then the two cable ports, and the weight/CG
    ''' call last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' This must come first, because the cable port methods dereference _equipment. The
            ' cast fails if the occurrence is not an Equipment.
            _equipment = CType(Occurrence, Equipment)

            '=====================================================
            ' Assembly Outputs
            '=====================================================

            If (Not DatumPoint1.HasBeenDeletedByUser) Then
                ' Create/Evaluate the output
                If (DatumPoint1.Output Is Nothing) Then
                    ' Create the output
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' Evaluate the output
                    If (Not IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Set whether the output can be deleted by the user as part of the deletion of another output
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            '=====================================================
            ' Assembly Output Ports
            '=====================================================
            If (Not CablePort1.HasBeenDeletedByUser) Then
                ' Create/Evaluate the output
                If (CablePort1.Output Is Nothing) Then
                    ' Create the output
                    CablePort1.Output = CreateCablePort1()
                Else
                    ' Evaluate the output
                    If (Not IsBehaviorControlledByUser(CablePort1.Output)) Then
                        ' Re-evaluation recomputes the location and normal from the current
                        ' dimensions and the equipment's matrix. Moving the equipment, or changing
                        ' DimLen, DimHubH or DimHubDist, therefore moves the port.
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                ' Set whether the output can be deleted by the user as part of the deletion of another output
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If (Not CablePort2.HasBeenDeletedByUser) Then
                ' Create/Evaluate the output
                If (CablePort2.Output Is Nothing) Then
                    ' Create the output
                    CablePort2.Output = CreateCablePort2()
                Else
                    ' Evaluate the output
                    If (Not IsBehaviorControlledByUser(CablePort2.Output)) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                ' Set whether the output can be deleted by the user as part of the deletion of another output
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Called on every evaluation after the outputs, passing the occurrence itself.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Creates port number 1 on the equipment for its part number and evaluates it at once, so the
    ''' new port already has its location and normal when it is stored in CablePort1.Output.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        ' Create the port constraint
        CType(cablePort, GenericPort).PortConstraint.ReferenceGeometry = CablePort1.Output

        ' Set the required properties on the port
        Dim cablePortPort1 As BusinessObject
        cablePortPort1 = cablePort

        EvaluateCablePort1(cablePortPort1)

        Return cablePortPort1

    End Function

    ''' <summary>
    ''' Sets the placement type, location and normal on every evaluation, not only on creation.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Get the port constraint and evaluate the placement type
        CType(cablePort, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim portLocation As Position
        Dim portDirection As Vector

        Dim transformationOrigin As Vector
        Dim eulerAngles As Vector

        Dim portMatrix As Matrix4X4 = New Matrix4X4()

        ' Nozzle Port 1 local matrix Transformation
        transformationOrigin = New Vector(-DimHubDist.Value, 0, ((DimLen.Value) + (2 * DimHubH.Value)) / 2)
        eulerAngles = New Vector(0, Math.PI / 2, 0)
        Dim CablePortMatrix As Matrix4X4 = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

        ' Multiplying by the equipment's own matrix carries the local hub placement into model
        ' space, so the port follows the equipment's position and rotation. The resulting origin
        ' becomes the port location and its X axis becomes the port normal.
        portMatrix = _equipment.Matrix * CablePortMatrix

        portLocation = portMatrix.Origin
        portDirection = portMatrix.XAxis

        CType(cablePort, DistributionPort).Location = portLocation
        CType(cablePort, DistributionPort).NormalVector = portDirection

    End Sub

    ''' <summary>
    ''' Works the same way as CreateCablePort1 but with port number 2, and the port is placed by
    ''' EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject

        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        ' Create the port constraint
        CType(cablePort, GenericPort).PortConstraint.ReferenceGeometry = CablePort2.Output

        ' Set the required properties on the port
        Dim cablePortPort2 As BusinessObject
        cablePortPort2 = cablePort

        EvaluateCablePort2(cablePortPort2)

        Return cablePortPort2

    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)

        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Get the port constraint and evaluate the placement type
        CType(cablePort, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim portLocation As Position
        Dim portDirection As Vector

        Dim transformationOrigin As Vector
        Dim eulerAngles As Vector

        Dim portMatrix As Matrix4X4 = New Matrix4X4()

        ' Nozzle Port 2 local matrix Transformation
        transformationOrigin = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - (2 * DimHubH.Value)) / 2)
        eulerAngles = New Vector(0, Math.PI / 2, 0)
        Dim CablePortMatrix As Matrix4X4 = CType(GetTransformationMatrix(transformationOrigin, eulerAngles), Matrix4X4)

        portMatrix = _equipment.Matrix * CablePortMatrix

        portLocation = portMatrix.Origin
        portDirection = portMatrix.XAxis

        CType(cablePort, DistributionPort).Location = portLocation
        CType(cablePort, DistributionPort).NormalVector = portDirection

    End Sub

    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin and evaluates it immediately, which
    ''' positions it relative to the parent.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        Dim datumPoint As BusinessObject
        Dim position As Position = New Position(0.0R, 0.0R, 0.0R)

        Dim datumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), position, False)

        datumPoint = datumPoint1

        EvaluateDatumPoint1(datumPoint)

        Return datumPoint

    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim datumPoint1 As GenericShape = CType(businessObject, GenericShape)

        '==================================================================
        ' Assembly points are always modeled relative to the parent system
        '==================================================================
        Dim position As Position = New Position(0.0R, 0.0R, 0.0R)

        ' Set the origin position of the body
        SetChildPositonRelativeToParent(datumPoint1, position)

    End Sub


    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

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

            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' FlangeProjection and SeatingDepth take the definition's socket offset and socket
            ' depth only when TerminationClass is 5, and are zero otherwise.
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied
            ' regardless.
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
            ' The nominal diameter is split into its numeric size and its units string.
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

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
