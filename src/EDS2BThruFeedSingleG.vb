' Defines a parametric equipment symbol. ConstructOutputs turns the thirteen dimension inputs into
' solids stored in the Physical aspect. EvaluateAssembly creates or refreshes a datum point and
' two cable ports on the owning equipment. GetTransformationMatrix turns a translation plus three
' angles into a 4x4 matrix, and every solid and every port is placed through it. The cable ports
' reuse the hub cylinder's offset and angle, so they move with the same dimensions as the drawn
' hub. EvaluateAssembly must store the occurrence in _equipment before any port is created,
' because the port methods read that object's part number and placement matrix.
Option Explicit On
Imports System
Imports System.Math
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Middle.Exceptions
Imports ISPMath = Ingr.SP3D.Common.Middle.Math
''' <summary>
''' The class is a framework assembly definition, so the framework, not this code, calls
''' ConstructOutputs and EvaluateAssembly. Implementing ICustomWeightCG is what lets
''' EvaluateAssembly finish by calling EvaluateWeightCG on the occurrence.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class EDS2BThruFeedSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set at the start of every EvaluateAssembly run and only read by the cable-port methods. It
    ''' is Nothing until EvaluateAssembly has run.
    ''' </summary>
    Dim _equipment As Equipment
    <InputCatalogPartAttribute(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Inputs 2 to 14 are read through .Value. ConstructOutputs reads all of them, and the port
    ''' methods read DimHubDist, DimLen and DimHubH. The last attribute argument is each input's
    ''' default, and the worked numbers in the comments below use those defaults.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble
    ''' <summary>
    ''' These three outputs are managed one by one in EvaluateAssembly. The solids are not outputs
    ''' here; they are named entries in SimplePhysical.Outputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> Public CablePort2 As AssemblyOutput
    ''' <summary>
    ''' ConstructOutputs writes each solid into this aspect's Outputs under a fixed string key. A
    ''' solid whose size test fails is simply not written.
    ''' </summary>
    <AspectAttribute("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition

    ''' <summary>
    ''' No return type is declared, so the function returns Object. The port methods therefore
    ''' convert the result with CType, and ConstructOutputs relies on implicit conversion when it
    ''' assigns the result to Matrix4X4 variables.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        Dim s1, c1, s2, c2, s3, c3 As Double
        ' The angles are halved because they are first turned into a unit quaternion. Y drives the
        ' s1/c1 terms, Z drives s2/c2 and X drives s3/c3. With all angles zero, every sine is 0
        ' and every cosine is 1, which gives qw = 1 and qx = qy = qz = 0, so the rotation part is
        ' the identity.
        s1 = Sin(eulerAngles.Y / 2)
        c1 = Cos(eulerAngles.Y / 2)
        s2 = Sin(eulerAngles.Z / 2)
        c2 = Cos(eulerAngles.Z / 2)
        s3 = Sin(eulerAngles.X / 2)
        c3 = Cos(eulerAngles.X / 2)
        Dim c1c2, s1s2, qx, qy, qz, qw As Double
        c1c2 = c1 * c2
        s1s2 = s1 * s2
        qx = s3 * c1c2 - c3 * s1s2
        qy = c3 * s1 * c2 + s3 * c1 * s2
        qz = c3 * c1 * s2 - s3 * s1 * c2
        qw = c3 * c1c2 + s3 * s1s2
        Dim transformMatrix As New Matrix4X4
        ' Entries 0 to 10 hold the 3x3 rotation built from the quaternion. Entries 3, 7 and 11 are
        ' zero, entries 12 to 14 hold the translation, and entry 15 is 1. For angle π about Y, qy
        ' = 1 and qw = 0, so entries 0 and 10 become -1 and entry 5 becomes 1. That rotation
        ' negates X and Z and leaves Y unchanged.
        transformMatrix.SetIndexValue(0, (qw * qw + qx * qx - qy * qy - qz * qz))
        transformMatrix.SetIndexValue(1, (2 * qx * qy + 2 * qw * qz))
        transformMatrix.SetIndexValue(2, (2 * qx * qz - 2 * qw * qy))
        transformMatrix.SetIndexValue(3, 0)
        transformMatrix.SetIndexValue(4, (2 * qx * qy - 2 * qw * qz))
        transformMatrix.SetIndexValue(5, (qw * qw - qx * qx + qy * qy - qz * qz))
        transformMatrix.SetIndexValue(6, (2.0 * qy * qz + 2.0 * qw * qx))
        transformMatrix.SetIndexValue(7, 0)
        transformMatrix.SetIndexValue(8, (2.0 * qx * qz + 2.0 * qw * qy))
        transformMatrix.SetIndexValue(9, (2.0 * qy * qz - 2.0 * qw * qx))
        transformMatrix.SetIndexValue(10, (qw * qw - qx * qx - qy * qy + qz * qz))
        transformMatrix.SetIndexValue(11, 0)
        transformMatrix.SetIndexValue(12, translation.X)
        transformMatrix.SetIndexValue(13, translation.Y)
        transformMatrix.SetIndexValue(14, translation.Z)
        transformMatrix.SetIndexValue(15, 1)
        Return transformMatrix
    End Function

    ''' <summary>
    ''' Each solid follows the same steps. The shape is built in local coordinates, the helper's
    ''' active matrix is reset, and the shape is moved once by its own Transform1 before being
    ''' stored. Each solid has its own size test, and a solid is skipped when that size is zero or
    ''' negative.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Const METHOD = "ConstructOutputs"
        Try
            With New SymbolGeometryHelper
                ' All three variables start as new matrices. Transform1 is overwritten before
                ' every use.
                Dim Transform1, MountTransform, SurfaceCoverTransform As New Matrix4X4
                Dim center As Vector
                Dim rotationKit As Vector
                Dim objGeom3D As Geometry3d
                Dim positions As Collection(Of Position)
                Dim positions2 As Collection(Of Position)
                ' The test reduces algebraically to DimInDep > 0. The box is a closed five-point
                ' DimWid by DimLen rectangle in the YZ plane, extruded along X by DimInDep.
                If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                    ' The π turn about Y flips the extrusion to -X. The translation then starts it
                    ' at -(DimDep - DimInDep). With the defaults, it starts at x = -0.009525 and
                    ' ends at -0.009525 - 0.0682625 = -0.0777875, which is -DimDep. The rectangle
                    ' is symmetric, so the Z flip does not change its footprint.
                    center = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    .SetActiveMatrix(New Matrix4X4)
                    positions = New Collection(Of Position) From {
                New Position(0, -(DimWid.Value / 2), -(DimLen.Value / 2), False),
                New Position(0, (DimWid.Value / 2), -(DimLen.Value / 2), False),
                New Position(0, (DimWid.Value / 2), (DimLen.Value / 2), False),
                New Position(0, -(DimWid.Value / 2), (DimLen.Value / 2), False),
                New Position(0, -(DimWid.Value / 2), -(DimLen.Value / 2), False)
                    }
                    objGeom3D = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), (DimDep.Value - (DimDep.Value - DimInDep.Value)), True)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("BodyBox1") = objGeom3D
                End If
                ' The hub cylinder has radius DimHubD*1.25/2 and length DimLen + 2*DimHubH. With
                ' the defaults, that is 0.0079375 and 0.17065625. It is placed at z = half that
                ' length and x = -DimHubD... no offset other than -DimHubDist, turned a quarter
                ' turn about Y. CablePort1 uses exactly this center and angle.
                If DimLen.Value + 2 * DimHubH.Value > 0 Then
                    center = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                    rotationKit = New Vector(0, PI / 2, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    .SetActiveMatrix(New Matrix4X4)
                    objGeom3D = .CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + 2 * DimHubH.Value)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("HubCylinder1") = objGeom3D
                End If
                ' A zero translation and zero angles give an identity matrix, as traced in
                ' GetTransformationMatrix. Multiplying by it keeps each bolt's and mount box's own
                ' transform.
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                ' Both bolts are cylinders of radius DimBoltDia/2 and length DimMThk, so both are
                ' skipped when the mount thickness is not positive.
                If DimMThk.Value > 0 Then
                    ' The two bolts sit at diagonally opposite offsets, (0, +DimBoltH,
                    ' +DimBoltV/2) here and the negated Y and Z for Bolt2. With the defaults,
                    ' these are (0, ±0.0333375, ±0.0746125).
                    center = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    ' MountTransform is the identity here, so this product leaves
                    ' Transform1 unchanged.
                    Transform1 = MountTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    objGeom3D = .CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("Bolt1") = objGeom3D
                End If
                If DimMThk.Value > 0 Then
                    center = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = MountTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    objGeom3D = .CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("Bolt2") = objGeom3D
                End If
                ' Both mount boxes are extruded by DimHubH*1.25, so the test reduces to DimHubH >
                ' 0. The cross-section depends on DimSW, DimHubD and DimMThk, but none of those
                ' are tested here.
                If DimHubH.Value * 1.25 > 0 Then
                    ' Let r be the enlarged hub radius, DimHubD*1.25/2. The rectangle's half-width
                    ' is DimSW/4 + r/2, and its center is at y = DimSW/4 - r/2, so it spans from
                    ' -r to DimSW/2 in Y. With the defaults, it spans from -0.0079375 to 0.04445.
                    ' Z is placed at the hub end, DimLen/2 + DimHubH = 0.085328125.
                    center = New Vector(-DimMThk.Value / 2, DimSW.Value / 4 - DimHubD.Value * 1.25 / 4, DimLen.Value / 2 + DimHubH.Value)
                    rotationKit = New Vector(0, PI / 2, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = MountTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    positions2 = New Collection(Of Position) From {
                New Position(0, -((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), -(DimMThk.Value / 2), False),
                New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), -(DimMThk.Value / 2), False),
                New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False),
                New Position(0, -((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False),
                New Position(0, -((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), -(DimMThk.Value / 2), False)
                    }
                    ' The quarter turn about Y moves this X extrusion onto the Z axis. The turn
                    ' does not change the box's Y span.
                    objGeom3D = New Projection3d(New LineString3d(positions2), New Vector(1, 0, 0), (DimHubH.Value * 1.25), True)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("MountBox1") = objGeom3D
                End If
                If DimHubH.Value * 1.25 > 0 Then
                    ' This mirrors MountBox1. The Y center and Z are negated, so the box spans
                    ' from -DimSW/2 to +r at the opposite hub end. The angle is -π/2, which gives
                    ' rotation entries 0 to 2 of (0, 0, 1) instead of (0, 0, -1).
                    center = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                    rotationKit = New Vector(0, -PI / 2, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = MountTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    positions2 = New Collection(Of Position) From {
                New Position(0, -((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), -(DimMThk.Value / 2), False),
                New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), -(DimMThk.Value / 2), False),
                New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False),
                New Position(0, -((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False),
                New Position(0, -((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), -(DimMThk.Value / 2), False)
                    }
                    objGeom3D = New Projection3d(New LineString3d(positions2), New Vector(1, 0, 0), (DimHubH.Value * 1.25), True)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("MountBox2") = objGeom3D
                End If
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
                ' The surface cover is stacked outward from x = -DimDep. The first box is a full
                ' DimSW by DimLen rectangle, DimSThk*0.25 thick. After the π turn it occupies x
                ' from -DimDep to -DimDep - 0.25*DimSThk, which with the defaults is -0.0777875 to
                ' -0.09525.
                If DimSThk.Value * 0.25 > 0 Then
                    center = New Vector(-DimDep.Value, 0, 0)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = SurfaceCoverTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    positions2 = New Collection(Of Position) From {
                New Position(0, -(DimSW.Value / 2), -(DimLen.Value / 2), False),
                New Position(0, (DimSW.Value / 2), -(DimLen.Value / 2), False),
                New Position(0, (DimSW.Value / 2), (DimLen.Value / 2), False),
                New Position(0, -(DimSW.Value / 2), (DimLen.Value / 2), False),
                New Position(0, -(DimSW.Value / 2), -(DimLen.Value / 2), False)
                    }
                    objGeom3D = New Projection3d(New LineString3d(positions2), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("SurfaceCoverBox1") = objGeom3D
                End If
                If DimSThk.Value * 0.25 > 0 Then
                    ' The second box starts where the first ends and has the same thickness, so
                    ' the two reach -DimDep - 0.5*DimSThk.
                    center = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0, 0)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = SurfaceCoverTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    ' This rectangle is 70% of the cover in both directions. With the defaults, it
                    ' is 0.06223 by about 0.0905669.
                    positions2 = New Collection(Of Position) From {
                New Position(0, -((DimSW.Value * 0.7) / 2), -((DimLen.Value * 0.7) / 2), False),
                New Position(0, (DimSW.Value * 0.7 / 2), -((DimLen.Value * 0.7) / 2), False),
                New Position(0, (DimSW.Value * 0.7 / 2), (DimLen.Value * 0.7 / 2), False),
                New Position(0, -((DimSW.Value * 0.7) / 2), (DimLen.Value * 0.7 / 2), False),
                New Position(0, -((DimSW.Value * 0.7) / 2), -((DimLen.Value * 0.7) / 2), False)
                    }
                    objGeom3D = New Projection3d(New LineString3d(positions2), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("SurfaceCoverBox2") = objGeom3D
                End If
                ' The two cylinders share a radius of DimLen*0.1 and a length of DimSThk*0.5. They
                ' start at the outer face of the second cover box and are offset ±0.15*DimLen
                ' along Z. With the defaults, the radius is 0.012938125, the length is 0.034925
                ' and the offset is ±0.0194071875.
                If DimSThk.Value * 0.5 > 0 Then
                    center = New Vector(-DimDep.Value - (DimSThk.Value * 0.5), 0, DimLen.Value * 0.15)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = SurfaceCoverTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    objGeom3D = .CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, (DimSThk.Value * 0.5))
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("SurfaceCylinder1") = objGeom3D
                End If
                If DimSThk.Value * 0.5 > 0 Then
                    center = New Vector(-DimDep.Value - (DimSThk.Value * 0.5), 0, -DimLen.Value * 0.15)
                    rotationKit = New Vector(0, PI, 0)
                    Transform1 = GetTransformationMatrix(center, rotationKit)
                    Transform1 = SurfaceCoverTransform * Transform1
                    .SetActiveMatrix(New Matrix4X4)
                    objGeom3D = .CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, (DimSThk.Value * 0.5))
                    objGeom3D.Transform(Transform1)
                    SimplePhysical.Outputs("SurfaceCylinder2") = objGeom3D
                End If
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                MountTransform = GetTransformationMatrix(center, rotationKit)
                center = New Vector(0, 0, 0)
                rotationKit = New Vector(0, 0, 0)
                SurfaceCoverTransform = GetTransformationMatrix(center, rotationKit)
            End With
        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception with its original stack trace,
            ' so the caller sees the same error unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each managed output goes through the same steps. It is skipped entirely if the user deleted
    ''' it, created if it is absent, and recomputed only when the user has not taken control of its
    ''' behavior. CanDeleteIndependently is then set to mirror that user control, so only
    ''' user-controlled outputs can be deleted on their own.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Const METHOD = "EvaluateAssembly"
        Try
            ' This must run first because the Create and Evaluate port methods read
            ' _equipment.Part.PartNumber and _equipment.Matrix. DirectCast throws if the
            ' occurrence is not Equipment.
            _equipment = DirectCast(Occurrence, Equipment)
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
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
            ' This runs after all three outputs are handled, through this class's own
            ' ICustomWeightCG implementation.
            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The port is created with index 1 on the equipment's part and placed at once by
    ''' EvaluateCablePort1. The new object is then returned for EvaluateAssembly to store as the
    ''' output.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Const METHOD = "CreateCablePort1"
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, Me._equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = port
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' The same code serves both the first placement and every later refresh. Each call overwrites
    ''' the placement type, the location and the normal from the current dimensions.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Const METHOD = "EvaluateCablePort1"
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim center As Vector
        Dim rotation As Vector
        Dim Mat As Matrix4X4
        '/* Get position and direction vectors */
        center = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        ' The center is the same as HubCylinder1's center, (-DimHubDist, 0, (DimLen +
        ' 2*DimHubH)/2), which with the defaults is (-0.01905, 0, 0.085328125). The rotation is
        ' also the same quarter turn, so the port lands on the drawn hub.
        rotation = New Vector(0, PI / 2, 0)
        ' The local placement is premultiplied by the equipment's matrix, so the port follows the
        ' equipment's position and orientation in the model rather than staying in symbol
        ' coordinates.
        Mat = Me._equipment.Matrix * CType(GetTransformationMatrix(center, rotation), Matrix4X4)
        port.Location = Mat.Origin
        ' The direction comes from the combined matrix's X axis. The quarter turn about Y is
        ' therefore what sets the port's direction, not only its position.
        port.NormalVector = Mat.XAxis
    End Sub
    Private Function CreateCablePort2() As BusinessObject
        Const METHOD = "CreateCablePort2"
        ' This matches CreateCablePort1 except for port index 2 and its own output slot.
        Dim port As New CablePort(_equipment.Part.PartNumber, 2, Me._equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = port
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Const METHOD = "EvaluateCablePort2"
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim center As Vector
        Dim rotation As Vector
        Dim Mat As Matrix4X4
        '/* Get position and direction vectors */
        center = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        ' The only difference from port 1 is the negated Z of the center, -(DimLen + 2*DimHubH)/2,
        ' which puts the port at the opposite hub end. The angle stays +π/2, so the XAxis is built
        ' the same way as for port 1.
        rotation = New Vector(0, PI / 2, 0)
        Mat = Me._equipment.Matrix * CType(GetTransformationMatrix(center, rotation), Matrix4X4)
        port.Location = Mat.Origin
        port.NormalVector = Mat.XAxis
    End Sub
    Private Function CreateDatumPoint1() As BusinessObject
        Const METHOD = "CreateDatumPoint1"
        Dim point1Position As New Position(0, 0, 0)
        ' The datum is created at the symbol origin and then passed through EvaluateDatumPoint1,
        ' so creation and refresh share one placement rule.
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), point1Position, False)
        Dim businessObject As BusinessObject = datumShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' This re-applies the fixed origin relative to the parent on every refresh. No input dimension
    ''' can move the datum.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Const METHOD = "EvaluateDatumPoint1"
        Dim datumShape As GenericShape = DirectCast(businessObject, GenericShape)
        Dim point1Position As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumShape, point1Position)
    End Sub

    ''' <summary>
    ''' This is a plain field copy of a PipePortDef, so later code can read the values without going
    ''' back to the definition.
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
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth copy the combined definition values only when
            ' TerminationClass is 5. In every other case they are 0, while
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth always keep the raw
            ' values.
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
            ' The nominal diameter is split into its numeric size and its unit string. The unit
            ' string is needed to interpret the size.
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

    ''' <summary>
    ''' This returns the arctangent in radians, in the open range (-π/2, π/2). For example, an input
    ''' of 1 gives π/4.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
End Class
