' Builds the physical symbol of an enclosure-style equipment item from thirteen dimension inputs,
' and places its datum point and cable port. ConstructOutputs makes each shape in local
' coordinates, positions it with a matrix from GetTransformationMatrix and stores it under a fixed
' name in the SimplePhysical aspect. A shape is skipped when its guarding size is not positive.
' EvaluateAssembly first caches the occurrence as an Equipment in _equipment, which the cable-port
' routines read. It then creates or re-evaluates DatumPoint1 and CablePort1 unless the user
' deleted them or took control of them, and the cable port's offsets come from the same hub
' dimensions DimHubDist, DimLen and DimHubH.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Equipment.Middle.Services

'''<summary>
'''Equipment Assembly Class
'''</summary>
<VariableOutputs, CacheOption(CacheOptionType.CacheOut), SymbolVersion("1.0.0.0")> _
Public Class EDSESDeadEndSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Variables"
    ''' <summary>
    ''' Set from Occurrence at the start of EvaluateAssembly and read by CreateCablePort1 and
    ''' EvaluateCablePort1 for the part number and the placement matrix; both are only reached after
    ''' that assignment.
    ''' </summary>
    Dim _equipment As Equipment
#End Region

#Region "Input Definitions"
    ''' <summary>
    ''' The catalog part takes input position 1 and the thirteen dimensions follow at positions 2
    ''' through 14; each InputDouble also carries a name, a description and the default value used
    ''' in the worked examples below.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Halved to give the radius of both bolt cylinders; the default gives a radius of 0.004365625.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> _
    Public DimBoltDia As InputDouble
    ''' <summary>
    ''' Bolt1 sits at +DimBoltH and Bolt2 at −DimBoltH along Y, so the bolts are 2 × DimBoltH apart
    ''' sideways.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> _
    Public DimBoltH As InputDouble
    ''' <summary>
    ''' Each bolt is offset by half of this along Z, in opposite directions, so the full value is
    ''' the vertical spacing between the two bolts.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> _
    Public DimBoltV As InputDouble
    ''' <summary>
    ''' The body box ends at X = −DimDep, and every surface-cover shape is offset from there by a
    ''' fraction of DimSThk.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> _
    Public DimDep As InputDouble
    ''' <summary>
    ''' Scaled by 1.25 wherever it is used, so the hub cylinder's radius is 1.25 × DimHubD / 2
    ''' (0.0079375 by default), and the second mount box reaches out to that same radius.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> _
    Public DimHubD As InputDouble
    ''' <summary>
    ''' Shifts both the hub cylinder and the cable port along −X by this amount.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> _
    Public DimHubDist As InputDouble
    ''' <summary>
    ''' Both mount boxes are extruded 1.25 × DimHubH deep, and the hub cylinder, the mount boxes and
    ''' the cable port all reach DimHubH past half the enclosure length.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> _
    Public DimHubH As InputDouble
    ''' <summary>
    ''' Thickness of the body box; the gap DimDep − DimInDep is the body box's offset from the
    ''' origin along −X.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> _
    Public DimInDep As InputDouble
    ''' <summary>
    ''' Length along Z of the body box and of surface cover box 1; 0.35 × DimLen is also the
    ''' circumradius of the hexagonal solid.
    ''' </summary>
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> _
    Public DimLen As InputDouble
    ''' <summary>
    ''' Used both as the bolt cylinder length and as the thickness of the two mount boxes; zero
    ''' suppresses both bolts.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> _
    Public DimMThk As InputDouble
    ''' <summary>
    ''' Total depth of the surface-cover stack beyond DimDep; each cover shape uses a fixed fraction
    ''' of it for its offset and its extrusion.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.060325)> _
    Public DimSThk As InputDouble
    ''' <summary>
    ''' Width of surface cover box 1, and the base for the sizes of the smaller cover shapes and of
    ''' both mount boxes.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> _
    Public DimSW As InputDouble
    ''' <summary>
    ''' Used only for the body box width.
    ''' </summary>
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> _
    Public DimWid As InputDouble
#End Region

#Region "Output Definitions"
    ''' <summary>
    ''' Both outputs are created or refreshed in EvaluateAssembly, not in ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.DefaultState)> _
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ColdLocked)> _
    Public CablePort1 As AssemblyOutput
#End Region

#Region "Aspect Definitions"
    ''' <summary>
    ''' ConstructOutputs writes up to eleven named geometries into this aspect's Outputs; a name is
    ''' left unset whenever its guard fails.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region

#Region "Construct Outputs"
    ''' -----------------------------------------------------------------------------------
    ''' <Summary>
    ''' GetTransformationMatrix
    ''' <para/>
    ''' Returns the Transformation Matrix based on X- then Y-axes rotation convention
    ''' </Summary>
    ''' -----------------------------------------------------------------------------------
    Private Function GetTransformationMatrix(ByVal translation As Vector, _
                                             ByVal eulerAngles As Vector)

        ' The Y angle feeds phi, the Z angle theta and the X angle psi, each halved because the
        ' next steps build a rotation quaternion from half-angles. Every caller in the class
        ' passes only a Y angle (0, ±π/2 or π), so the result is a rotation about Y plus the
        ' translation.
        Dim sinPhi As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosPhi As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinThe As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosThe As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinPsi As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosPsi As Double = Math.Cos(eulerAngles.X / 2)

        Dim ab As Double = cosPhi * cosThe
        Dim cd As Double = sinPhi * sinThe

        ' z carries the quaternion's scalar part and w, x, y its vector part. With only a Y angle
        ' θ, phi = θ/2 and the other half-angles are zero, so w = y = 0, x = sin(θ/2) and z =
        ' cos(θ/2).
        Dim w As Double = sinPsi * ab - cosPsi * cd
        Dim x As Double = cosPsi * sinPhi * cosThe + sinPsi * cosPhi * sinThe
        Dim y As Double = cosPsi * cosPhi * sinThe - sinPsi * sinPhi * cosThe
        Dim z As Double = cosPsi * ab + sinPsi * cd

        ' Entries 0–2, 4–6 and 8–10 hold the rotation and 3, 7, 11 are zero, while 12–14 hold the
        ' translation with 15 = 1. For a Y angle of π, x = 1 and z = 0, giving −1, 1, −1 in
        ' entries 0, 5, 10: a half turn that flips X and Z. For π/2, x = z = √2/2, giving entries
        ' 0–2 = (0, 0, −1) and 8–10 = (1, 0, 0), so local X goes to −Z and local Z to +X.
        Dim matrix As Matrix4X4 = New Matrix4X4
        matrix.SetIndexValue(0, z * z + w * w - x * x - y * y)
        matrix.SetIndexValue(1, 2 * w * x + 2 * z * y)
        matrix.SetIndexValue(2, 2 * w * y - 2 * z * x)
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * w * x - 2 * z * y)
        matrix.SetIndexValue(5, z * z - w * w + x * x - y * y)
        matrix.SetIndexValue(6, 2 * x * y + 2 * z * w)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * w * y + 2 * z * x)
        matrix.SetIndexValue(9, 2 * x * y - 2 * z * w)
        matrix.SetIndexValue(10, z * z - w * w - x * x + y * y)
        matrix.SetIndexValue(11, 0)
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        ' Declared with no As clause, so the matrix comes back typed as Object; ConstructOutputs
        ' assigns it straight to Matrix4X4 variables and EvaluateCablePort1 converts it with
        ' CType. With all angles zero, z = 1 and w, x, y are 0, which gives the identity plus the
        ' translation.
        Return matrix

    End Function


    '''-----------------------------------------------------------' '''
    '''      Overriding method to construct equipment geometry.   ' '''
    '''-----------------------------------------------------------' '''
    Protected Overrides Sub ConstructOutputs()
        ' Each shape takes the same steps: build a placement from a translation and a Y rotation,
        ' reset the helper's active matrix, make the solid in local coordinates, transform it, and
        ' store it under its name.
        Try
            ' Obtain the symbol geometry helper object
            Dim symbolGeometryHelper As New SymbolGeometryHelper()

            'create matrix for setting coordinate system
            Dim Matrix_Placement As Ingr.SP3D.Common.Middle.Matrix4X4
            ' These starting matrices are replaced by GetTransformationMatrix results before any
            ' of them is used.
            Matrix_Placement = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim Matrix_BoltPlacement As Ingr.SP3D.Common.Middle.Matrix4X4
            Matrix_BoltPlacement = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim Matrix_BoxPlacement As Ingr.SP3D.Common.Middle.Matrix4X4
            Matrix_BoxPlacement = New Ingr.SP3D.Common.Middle.Matrix4X4
            '---------------------------------------------------------------------------------------------
            'Enclosure Box1
            '---------------------------------------------------------------------------------------------
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' The guard and the extrusion length both reduce to DimInDep. The profile is
                ' pushed along +X, the π turn sends it toward −X, and the translation moves it by
                ' −(DimDep − DimInDep); with the defaults the box spans X from −0.0777875 to
                ' −0.009525.
                Dim tran_s1 As New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)

                ' Resets the helper's active matrix. The box below is a Projection3d built
                ' outside the helper, so only Matrix_Placement places it.
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' A DimWid by DimLen rectangle in the local YZ plane, centred on the origin; the
                ' fifth point repeats the first to close the line string.
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)
                profilePoints.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                profilePoints. _
                    Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))

                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                                     New Vector(1, 0, 0), _
                                     DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to box
                SimplePhysical.Outputs("BodyBox1") = geom1

            End If

            ' The hub is made whenever DimLen + DimHubH is positive, even if one of the two is
            ' zero or negative on its own.
            If DimLen.Value + DimHubH.Value > 0 Then 'DIMENIONS ARE NOT ZERO.
                '---------------------------------------------------------------------------------------------
                'Hub Cylinder 1
                '---------------------------------------------------------------------------------------------
                Dim tran_s1 As New Vector(-(DimHubDist.Value), 0, DimLen.Value / 2)
                ' A quarter turn about Y, as traced in GetTransformationMatrix for π/2.
                Dim rot_s1 As New Vector(0, (Math.PI / 2), 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)

                ' An identity active matrix makes CreateCylinder build in local coordinates,
                ' so only Matrix_Placement positions the cylinder.
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Radius 1.25 × DimHubD / 2 and length DimLen + DimHubH, which is 0.0079375 and
                ' 0.15001875 with the defaults. The placement origin is at Z = DimLen / 2, and
                ' DimLen / 2 minus that length is −DimLen / 2 − DimHubH, the Z used for the cable
                ' port and mount box 2.
                Dim geom1 As Geometry3d = _
                    symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + DimHubH.Value)
                ' Apply the active matrix to the geometry from CreateCylinder
                geom1.Transform(Matrix_Placement)
                ' Set output to cylinder
                SimplePhysical.Outputs("HubCylinder1") = geom1

            End If

            '---------------------------------------------------------------------------------------------
            'Create Matrix that represents BoltPlacement
            '---------------------------------------------------------------------------------------------
            Dim tran_s2 As New Vector(0, 0, 0)
            Dim rot_s2 As New Vector(0, 0, 0)
            ' All-zero inputs give the identity, so the later Matrix_BoltPlacement *
            ' Matrix_Placement products leave each bolt and mount-box placement unchanged;
            ' non-zero tran_s2 or rot_s2 values would move all four of those shapes together.
            Matrix_BoltPlacement = GetTransformationMatrix(tran_s2, rot_s2)

            ' Create Cylinder 2
            If DimMThk.Value > 0 Then 'DIMENIONS ARE NOT ZERO.

                ' Bolt1 is at +DimBoltH in Y and +DimBoltV/2 in Z, and Bolt2 uses the opposite
                ' signs, so the pair sits on a diagonal through the origin (defaults: Y
                ' ±0.0333375, Z ±0.0746125).
                Dim tran_s1 As New Vector(0, DimBoltH.Value, (DimBoltV.Value / 2))
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoltPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Radius DimBoltDia / 2 and length DimMThk, the same thickness as the mount boxes.
                Dim geom2 As Geometry3d = _
                    symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)

                ' Apply the active matrix to the geometry from CreateCylinder
                geom2.Transform(Matrix_Placement)
                ' Set output to cylinder
                SimplePhysical.Outputs("Bolt1") = geom2

            End If

            ' Create Cylinder 3
            If DimMThk.Value > 0 Then 'DIMENIONS ARE NOT ZERO.

                ' Mirror of Bolt1 through the origin; it has the same DimMThk guard, so either
                ' both bolts appear or neither does.
                Dim tran_s1 As New Vector(0, -DimBoltH.Value, (-DimBoltV.Value / 2))
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoltPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                Dim geom2 As Geometry3d = _
                    symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)

                ' Apply the active matrix to the geometry from CreateCylinder
                geom2.Transform(Matrix_Placement)
                ' Set output to cylinder
                SimplePhysical.Outputs("Bolt2") = geom2

            End If

            '---------------------------------------------------------------------------------------------
            'Mount Box 1
            '---------------------------------------------------------------------------------------------
            If DimHubH.Value * 1.25 > 0 Then 'DIMENIONS ARE NOT ZERO.
                'CREATE BOX
                Dim tran_s1 As New Vector(-DimMThk.Value / 2, (-DimSW.Value / 8) + (DimSW.Value * 0.5), DimLen.Value / 2 + DimHubH.Value)
                ' Mount box 1 is placed at X = −DimMThk/2, Y = −DimSW/8 + DimSW/2 = 3 × DimSW/8
                ' (0.0333375 with the defaults) and Z = DimLen/2 + DimHubH (0.085328125). Its
                ' guard, DimHubH × 1.25 > 0, is the same as DimHubH > 0.
                Dim rot_s1 As New Vector(0, (Math.PI / 2), 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoltPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' A DimSW/4 wide by DimMThk tall rectangle centred on the origin, so once placed
                ' it covers Y from DimSW/4 to DimSW/2.
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)
                profilePoints.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                profilePoints.Add(New Position(0, (DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                profilePoints.Add(New Position(0, (DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                profilePoints.Add(New Position(0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                profilePoints. _
                    Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))


                ' Extruded 1.25 × DimHubH along local X, which the quarter turn sends toward −Z
                ' from Z = DimLen/2 + DimHubH. The turn also sends the profile's ±DimMThk/2 in Z
                ' to X, and the −DimMThk/2 shift makes that X from −DimMThk to 0.
                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                        New Vector(1, 0, 0), _
                        DimHubH.Value * 1.25, True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to box
                SimplePhysical.Outputs("MountBox1") = geom1

            End If
            '---------------------------------------------------------------------------------------------
            'Mount Box 2
            '---------------------------------------------------------------------------------------------
            If DimHubH.Value * 1.25 > 0 Then 'DIMENIONS ARE NOT ZERO.
                'CREATE BOX
                Dim tran_s1 As New Vector(-DimMThk.Value / 2, (-DimSW.Value / 4) + (DimHubD.Value * 1.25 / 4), -DimLen.Value / 2 - DimHubH.Value)
                ' A quarter turn the other way, so this box's extrusion runs toward +Z from Z =
                ' −DimLen/2 − DimHubH, mirroring mount box 1 across the enclosure.
                Dim rot_s1 As New Vector(0, -(Math.PI / 2), 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoltPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)
                ' The half-width is (DimSW/2 + 1.25 × DimHubD/2)/2 and the centre Y is −DimSW/4 +
                ' 1.25 × DimHubD/4, so the box covers Y from −DimSW/2 up to the hub radius 1.25 ×
                ' DimHubD/2; with the defaults that is −0.04445 to 0.0079375.
                profilePoints.Add(New Position(0, -((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, -DimMThk.Value / 2, False))
                profilePoints.Add(New Position(0, ((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, -DimMThk.Value / 2, False))
                profilePoints.Add(New Position(0, ((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, DimMThk.Value / 2, False))
                profilePoints.Add(New Position(0, -((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, DimMThk.Value / 2, False))
                profilePoints. _
                    Add(New Position(0, -((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, -DimMThk.Value / 2, False))


                ' Same 1.25 × DimHubH extrusion and DimMThk thickness as mount box 1, so both
                ' boxes occupy X from −DimMThk to 0.
                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                        New Vector(1, 0, 0), _
                        DimHubH.Value * 1.25, True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to box
                SimplePhysical.Outputs("MountBox2") = geom1

            End If

            '---------------------------------------------------------------------------------------------
            'Create Matrix that represents Surface Cover
            '---------------------------------------------------------------------------------------------
            Dim tran_s3 As New Vector(0, 0, 0)
            Dim rot_s3 As New Vector(0, 0, 0)
            ' Also the identity; it does for the surface-cover shapes what Matrix_BoltPlacement
            ' does for the bolts and mount boxes.
            Matrix_BoxPlacement = GetTransformationMatrix(tran_s3, rot_s3)
            '---------------------------------------------------------------------------------------------
            'Surface Cover Box 1
            '---------------------------------------------------------------------------------------------
            If DimSThk.Value * 0.25 > 0 Then 'DIMENIONS ARE NOT ZERO.
                'CREATE BOX
                Dim tran_s1 As New Vector(-DimDep.Value, 0, 0)
                ' The cover stack starts at X = −DimDep, where the body box ends. Every cover
                ' shape is turned π about Y, so its +X extrusion runs toward −X, and the guards
                ' here and below all reduce to DimSThk > 0.
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoxPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)
                ' A DimSW by DimLen rectangle, closed by repeating its first point.
                profilePoints.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                profilePoints.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                ' Depth DimSThk / 4, so this layer spans X from −DimDep to −DimDep − 0.25 ×
                ' DimSThk (−0.0777875 to −0.09286875 with the defaults).
                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                                     New Vector(1, 0, 0), _
                                     DimSThk.Value * 0.25, True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to box
                SimplePhysical.Outputs("SurfaceCoverBox1") = geom1

            End If

            '---------------------------------------------------------------------------------------------
            'Surface Cover Box 2
            '---------------------------------------------------------------------------------------------
            If DimSThk.Value * 0.05 > 0 Then 'DIMENIONS ARE NOT ZERO.
                'CREATE BOX
                Dim tran_s1 As New Vector(-DimDep.Value - (DimSThk.Value * 0.8), 0, DimSW.Value * 0.6 / 4)
                ' Starts 0.8 × DimSThk beyond DimDep and is shifted by +0.15 × DimSW in Z (DimSW ×
                ' 0.6 / 4).
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoxPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)
                ' Profile 0.05 × DimSW wide in Y and 0.3 × DimSW tall in Z, centred; with the Z
                ' shift the placed box covers Z from 0 to 0.3 × DimSW.
                profilePoints.Add(New Position(0, -(DimSW.Value * 0.05) / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                profilePoints.Add(New Position(0, DimSW.Value * 0.05 / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                profilePoints.Add(New Position(0, DimSW.Value * 0.05 / 2, DimSW.Value * 0.6 / 2 / 2, False))
                profilePoints.Add(New Position(0, -(DimSW.Value * 0.05) / 2, DimSW.Value * 0.6 / 2 / 2, False))
                profilePoints.Add(New Position(0, -(DimSW.Value * 0.05) / 2, -(DimSW.Value * 0.6 / 2) / 2, False))

                ' Only 0.05 × DimSThk deep, so it spans X from −DimDep − 0.8 × DimSThk to −DimDep
                ' − 0.85 × DimSThk, inside the range of surface cover box 3.
                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                                     New Vector(1, 0, 0), _
                                     DimSThk.Value * 0.05, True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to box
                SimplePhysical.Outputs("SurfaceCoverBox2") = geom1

            End If

            '---------------------------------------------------------------------------------------------
            'Surface Cover Box 3
            '---------------------------------------------------------------------------------------------
            If DimSThk.Value * 0.2 > 0 Then 'DIMENIONS ARE NOT ZERO.
                'CREATE BOX
                Dim tran_s1 As New Vector(-DimDep.Value - (DimSThk.Value * 0.8), 0, 0)
                ' Same start as box 2, 0.8 × DimSThk beyond DimDep, but centred in Z.
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoxPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)
                ' The half-width in Y is DimSW × 0.25 / 4 and the half-height in Z is 0.24 ×
                ' DimSW.
                profilePoints.Add(New Position(0, -(DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))
                profilePoints.Add(New Position(0, DimSW.Value * 0.25 / 2 / 2, -(DimSW.Value * 0.48) / 2, False))
                profilePoints.Add(New Position(0, DimSW.Value * 0.25 / 2 / 2, DimSW.Value * 0.48 / 2, False))
                profilePoints.Add(New Position(0, -(DimSW.Value * 0.25 / 2) / 2, DimSW.Value * 0.48 / 2, False))
                profilePoints.Add(New Position(0, -(DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))

                ' A depth of 0.2 × DimSThk ends the stack at X = −DimDep − DimSThk, the full cover
                ' thickness (−0.1381125 with the defaults).
                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                                     New Vector(1, 0, 0), _
                                     DimSThk.Value * 0.2, True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to box
                SimplePhysical.Outputs("SurfaceCoverBox3") = geom1

            End If

            '---------------------------------------------------------------------------------------------
            'Surface Cover Cylinder 1
            '---------------------------------------------------------------------------------------------
            If DimSThk.Value * 0.2 > 0 Then 'DIMENIONS ARE NOT ZERO.
                ' Placed 0.6 × DimSThk beyond DimDep, where the hexagonal solid's extrusion ends.
                Dim tran_s1 As New Vector(-DimDep.Value - (DimSThk.Value * 0.6), 0, 0)
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoxPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Radius DimSW × 0.5 / 2 (0.022225 with the defaults) and length 0.2 × DimSThk.
                ' Its offset plus its length, 0.6 + 0.2, equals the 0.8 × DimSThk offset where
                ' boxes 2 and 3 begin.
                Dim geom1 As Geometry3d = _
                    symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimSW.Value * 0.5 / 2, DimSThk.Value * 0.2)
                ' Apply the active matrix to the geometry from CreateCylinder
                geom1.Transform(Matrix_Placement)
                ' Set output to cylinder
                SimplePhysical.Outputs("SurfaceCylinder1") = geom1

            End If
            '---------------------------------------------------------------------------------------------
            'Surface Cover Hexagonal Solid 1
            '---------------------------------------------------------------------------------------------
            If DimSThk.Value * 0.35 > 0 Then 'DIMENIONS ARE NOT ZERO.
                ' Placed 0.25 × DimSThk beyond DimDep, right after the depth of surface cover box
                ' 1.
                Dim tran_s1 As New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0, 0)
                Dim rot_s1 As New Vector(0, Math.PI, 0)
                Matrix_Placement = GetTransformationMatrix(tran_s1, rot_s1)
                Matrix_Placement = Matrix_BoxPlacement * Matrix_Placement
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim profilePoints As Collection(Of Position) = New Collection(Of Position)

                ' A regular hexagon with circumradius R = 0.35 × DimLen, with corners at (0, ±R)
                ' and (±sin(π/3) × R, ±R/2) in local Y and Z, listed in order and closed by
                ' repeating the first. With the defaults R = 0.0452834375, so the flat sides sit
                ' about 0.0392 from the centre.
                profilePoints.Add(New Position(0, 0, -(DimLen.Value * 0.35)))
                profilePoints.Add(New Position(0, -Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), -(DimLen.Value * 0.35) / 2))
                profilePoints.Add(New Position(0, -Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), (DimLen.Value * 0.35) / 2))
                profilePoints.Add(New Position(0, 0, (DimLen.Value * 0.35)))
                profilePoints.Add(New Position(0, Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), (DimLen.Value * 0.35) / 2))
                profilePoints.Add(New Position(0, Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), -(DimLen.Value * 0.35) / 2))
                profilePoints.Add(New Position(0, 0, -(DimLen.Value * 0.35)))

                ' Extruded 0.35 × DimSThk, so it runs from 0.25 to 0.6 × DimSThk past DimDep.
                Dim geom1 As Geometry3d = _
                    New Projection3d(New LineString3d(profilePoints), _
                                     New Vector(1, 0, 0), _
                                     DimSThk.Value * 0.35, True)
                ' Apply the transformation matrix to the geometry
                geom1.Transform(Matrix_Placement)
                ' Set output to hexagonal solid
                SimplePhysical.Outputs("SurfaceHexagonalSolid1") = geom1

            End If

            '---------------------------------------------------------------------------------------------
            ' Cable Port Penetration placeholder
            '---------------------------------------------------------------------------------------------
            Dim tran_s6 As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim rot_s6 As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim Matrix_PortPenetration As Ingr.SP3D.Common.Middle.Matrix4X4
            Matrix_PortPenetration = GetTransformationMatrix(tran_s6, rot_s6)

            Dim tran_s7 As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim rot_s7 As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim Matrix_TubeRun As Ingr.SP3D.Common.Middle.Matrix4X4
            Matrix_TubeRun = GetTransformationMatrix(tran_s7, rot_s7)

            tran_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_PortPenetration = GetTransformationMatrix(tran_s6, rot_s6)

            tran_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_TubeRun = GetTransformationMatrix(tran_s7, rot_s7)

            tran_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_PortPenetration = GetTransformationMatrix(tran_s6, rot_s6)

            tran_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_TubeRun = GetTransformationMatrix(tran_s7, rot_s7)

            tran_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_PortPenetration = GetTransformationMatrix(tran_s6, rot_s6)

            tran_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_TubeRun = GetTransformationMatrix(tran_s7, rot_s7)

            tran_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s6 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_PortPenetration = GetTransformationMatrix(tran_s6, rot_s6)

            tran_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot_s7 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Matrix_TubeRun = GetTransformationMatrix(tran_s7, rot_s7)

        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception with its original stack trace to
            ' whatever called ConstructOutputs.
            Throw
        End Try
    End Sub
#End Region

#Region "Evaluate"

    ''' <summary>
    ''' Evaluates the equipment-assembly.
    '''</summary>
    Public Overloads Overrides Sub EvaluateAssembly()
        ' _equipment must be set before CablePort1 is handled, because CreateCablePort1 and
        ' EvaluateCablePort1 read it; CType raises InvalidCastException if Occurrence is not an
        ' Equipment.
        Try
            ' Set the output
            _equipment = CType(Occurrence, Equipment)

            ' Each output follows the same rule: a user deletion leaves it alone, a missing output
            ' is created, and an existing one is re-evaluated only while the user has not taken
            ' control of its behavior.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Recomputed on every evaluation, so the output can be deleted on its own only
                ' while it is under user control.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' Handled after the datum point; the port depends only on _equipment and the dimension
            ' inputs, not on DatumPoint1.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' Called last with the same occurrence; the method's body under ICustomWeightCG
            ' Members is empty.
            EvaluateWeightCG(Occurrence)

        Catch Exception As Exception
            Throw
        End Try

    End Sub

    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort = Nothing
        ' Port index 1 on the equipment, keyed by the catalog part number taken from
        ' _equipment.Part.
        port = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        ' Inside a VB function, its name used without arguments is the return variable, so this
        ' sets the result and the next line passes that same port to EvaluateCablePort1.
        CreateCablePort1 = port

        ' A new port gets its location and normal straight away rather than on the next
        ' EvaluateAssembly pass.
        EvaluateCablePort1(CreateCablePort1)
    End Function

    ''' <summary>
    ''' Evaluates the location and orientation of the cable port.
    '''</summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Implicit narrowing from BusinessObject; an object of any other type raises
        ' InvalidCastException here.
        Dim port As CablePort = businessObject

        port.PortConstraint.PortPlacementType = PortPlacementType.Free

        ' NOTE:  This is not an exhaustive list of PortPlacementTypes.

        Dim tran_s1 As New Vector(-(DimHubDist.Value), 0, ((-DimLen.Value - (2 * DimHubH.Value)) / 2))
        ' Same X offset and quarter turn about Y as the hub cylinder, with Z = (−DimLen − 2 ×
        ' DimHubH)/2 = −DimLen/2 − DimHubH. That is −0.085328125 with the defaults, the same Z
        ' where mount box 2 starts.
        Dim rot_s1 As New Vector(0, (Math.PI / 2), 0)
        Dim portMatrix As Matrix4X4
        ' Starting from the equipment's own matrix and multiplying by the local transform gives
        ' the port pose in model coordinates, so the port moves and turns with the equipment.
        portMatrix = _equipment.Matrix
        portMatrix *= CType(GetTransformationMatrix(tran_s1, rot_s1), Matrix4X4)

        ' Origin holds the combined translation and XAxis the image of local X; with an identity
        ' equipment matrix the quarter turn makes the normal (0, 0, −1).
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis

    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As New Position(0, 0, 0)
        ' Named DatumPoint1, in the CenterOfGravity aspect, with an XY axis direction at the local
        ' origin.
        Dim datumShape1 As GenericShape = CreateDatumShape("DatumPoint1", AspectID.CenterOfGravity, AxisDirection.XY, position, False)
        CreateDatumPoint1 = datumShape1
        ' Evaluated at once, so a new datum gets its position the same way as on later passes.
        EvaluateDatumPoint1(CreateDatumPoint1)
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape1 As GenericShape = DirectCast(businessObject, GenericShape)
        Dim position1 As New Position(0, 0, 0)
        ' Places the datum at the equipment origin every time; no input dimension affects it.
        SetChildPositonRelativeToParent(datumShape1, position1)
    End Sub

    ''' <summary>
    ''' Returns the arctangent in radians, between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#Region "ICustomWeightCG Members"

    ''' <summary>
    ''' Satisfies ICustomWeightCG and is called at the end of EvaluateAssembly; its body makes no
    ''' change to the business object passed in.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region


    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's end, flange, rating and size attributes, filled once by
    ''' the constructor.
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
        ''' Copies each property of pipePortDef into the matching field; NPD and its units come from
        ''' the Size and Units of the NPD member.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only for termination class 5 are FlangeProjection and SeatingDepth filled, from
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth; for any other class
            ' both stay 0, while the combined fields always get the raw values.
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
