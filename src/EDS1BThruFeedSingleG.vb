Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Common.Exceptions


''' <summary>
''' EquipmentTemplate is the part class symbol for EDS1B1.  EDS1B1 is a derived class from Equipment.  It
''' defines the inputs, outputs, and aspect variables.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EDS1BThruFeedSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Variables"


    ''' <summary>
    ''' This is Nothing until EvaluateAssembly assigns it. The port creation and evaluation methods
    ''' depend on it being set first.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Input Definitions"
    'Inputs to pass the value from permit workspace value to the symbol
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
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

#End Region

#Region "Output Definitions"

    <AssemblyOutput(1, "DatumPoint1"), _
       CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
         Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), _
      CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
        Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), _
      CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
        Public CablePort2 As AssemblyOutput

#End Region

#Region "Aspect Variable Definitions"

    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

#End Region

#Region "Construct Outputs"


    ''' <summary>
    ''' Builds a 4x4 placement from a translation and X, Y, Z Euler angles by forming a unit
    ''' quaternion first and expanding it into the rotation block, so the result never scales or
    ''' shears geometry. Entries 0-2, 4-6 and 8-10 hold the rotation, 12-14 the translation, 3, 7
    ''' and 11 are 0 and 15 is 1. Zero angles with a zero translation give the identity.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' translation: X,Y,Z translations.
        ' eulerAngles: Rotation around the X, Y, and Z axes of the local coordinate system (LCS). This follows the common X-Y-Z intrinsic Euler angles.
        Dim m As Matrix4X4
        ' Each sine and cosine takes half the angle, as a quaternion needs. Worked example: PI
        ' about Y gives s2 = 1, c2 = 0, so roty = 1, rotw = 0, and entries 0, 5 and 10 become -1,
        ' 1 and -1. X and Z are negated while Y is kept.
        Dim s2 As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        Dim c2 As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim s3 As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim c3 As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim s4 As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim c4 As Double = System.Math.Cos(eulerAngles.X / 2.0)
        Dim c2c3 As Double = c2 * c3
        Dim s2s3 As Double = s2 * s3
        ' rotx, roty, rotz and rotw are the quaternion's x, y, z and w parts. Note that s2/c2 come
        ' from Y, s3/c3 from Z and s4/c4 from X, so the digits do not follow axis order.
        Dim rotx As Double = s4 * c2c3 - c4 * s2s3
        Dim roty As Double = c4 * s2 * c3 + s4 * c2 * s3
        Dim rotz As Double = c4 * c2 * s3 - s4 * s2 * c3
        Dim rotw As Double = c4 * c2c3 + s4 * s2s3
        m = New Matrix4X4
        m.SetIndexValue(0, rotw * rotw + rotx * rotx - roty * roty - rotz * rotz)
        m.SetIndexValue(1, 2 * rotx * roty + 2 * rotw * rotz)
        ' For PI/2 about Y this entry is -1 and entry 8 is +1, so entries 0-2 are (0, 0, -1). For
        ' -PI/2 they are (0, 0, 1).
        m.SetIndexValue(2, 2 * rotx * rotz - 2 * rotw * roty)
        m.SetIndexValue(3, 0.0)
        m.SetIndexValue(4, 2 * rotx * roty - 2 * rotw * rotz)
        m.SetIndexValue(5, rotw * rotw - rotx * rotx + roty * roty - rotz * rotz)
        m.SetIndexValue(6, 2 * roty * rotz + 2 * rotw * rotx)
        m.SetIndexValue(7, 0.0)
        m.SetIndexValue(8, 2 * rotx * rotz + 2 * rotw * roty)
        m.SetIndexValue(9, 2 * roty * rotz - 2 * rotw * rotx)
        m.SetIndexValue(10, rotw * rotw - rotx * rotx - roty * roty + rotz * rotz)
        m.SetIndexValue(11, 0.0)
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1.0)
        GetTransformationMatrix = m
    End Function

    ''' <summary>
    ''' This method constructs the SymbolGeometryHelper using the current inputs and specified operation
    ''' so that the outputs can return the constructed graphic.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()


        Try

            Dim sg As New SymbolGeometryHelper
            Dim translateVector As Vector
            Dim rotateVector As Vector
            Dim sctrMatrix As Matrix4X4
            Dim enbxMatrix As Matrix4X4
            Dim surfCvrMatrix As Matrix4X4


            Dim BodyBox As Geometry3d
            Dim HubCyl As Geometry3d
            Dim MountBox As Geometry3d
            Dim Bolt As Geometry3d
            Dim SurfCvrBox As Geometry3d
            Dim SurfCvrCyl As Geometry3d
            Dim dPoints As Collection(Of Position)

            sctrMatrix = New Matrix4X4
            enbxMatrix = New Matrix4X4
            surfCvrMatrix = New Matrix4X4

            ' The expression reduces to DimInDep, so the body is built only when the inside depth
            ' is positive. A zero or negative depth drops BodyBox1 from the aspect rather than
            ' raising an error.
            If (DimDep.Value - (DimDep.Value - DimInDep.Value)) > 0 Then
                translateVector = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                rotateVector = New Vector(0.0, Math.PI, 0.0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                'Create body
                sg.SetActiveMatrix(New Matrix4X4())
                dPoints = New Collection(Of Position)
                dPoints.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                dPoints.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                dPoints.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                dPoints.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                dPoints.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                ' The profile lies in the plane x = 0 and is extruded DimInDep along +X. After the
                ' PI flip and the shift of -(DimDep - DimInDep) it spans x = -DimDep to -(DimDep -
                ' DimInDep). With the defaults that is -0.0777875 to -0.009525.
                BodyBox = New Projection3d(New LineString3d(dPoints), New Vector(1.0, 0.0, 0.0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                BodyBox.Transform(sctrMatrix)
                ' Each piece is stored under its own output name. Reusing a name would put two
                ' pieces under the same key.
                SimplePhysical.Outputs("BodyBox1") = BodyBox

            End If

            ' This guards the cylinder length. The same translation and rotation are repeated in
            ' EvaluateCablePort1, so a change here has to be made there as well, or the port will
            ' leave the hub end.
            If (DimLen.Value + 2 * DimHubH.Value) > 0 Then
                translateVector = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                rotateVector = New Vector(0.0, Math.PI / 2, 0.0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                ' Resets the helper's active matrix before each primitive, so placement comes only
                ' from the Transform call that follows.
                sg.SetActiveMatrix(New Matrix4X4)
                ' Radius is DimHubD*1.25/2 and length is DimLen + 2*DimHubH. With the defaults
                ' that is 0.0079375 and 0.17065625.
                HubCyl = sg.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + 2 * DimHubH.Value)
                HubCyl.Transform(sctrMatrix)
                SimplePhysical.Outputs("HubCylinder1") = HubCyl
            End If

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            If DimMThk.Value > 0 Then
                ' The two bolts sit at diagonally opposite corners, (0, +BoltH, +BoltV/2) and (0,
                ' -BoltH, -BoltV/2). With the defaults that is y = ±0.0333375 and z = ±0.0746125.
                translateVector = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                rotateVector = New Vector(0, Math.PI, 0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                ' enbxMatrix is the identity here, so the product leaves the bolt in place.
                ' Changing enbxMatrix moves both bolts and both mount boxes together.
                sctrMatrix = enbxMatrix * sctrMatrix

                sg.SetActiveMatrix(New Matrix4X4)
                Bolt = sg.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                Bolt.Transform(sctrMatrix)
                SimplePhysical.Outputs("Bolt1") = Bolt
            End If

            If DimMThk.Value > 0 Then
                translateVector = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                rotateVector = New Vector(0, Math.PI, 0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                sctrMatrix = enbxMatrix * sctrMatrix
                sg.SetActiveMatrix(New Matrix4X4)
                Bolt = sg.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                Bolt.Transform(sctrMatrix)
                SimplePhysical.Outputs("Bolt2") = Bolt
            End If

            If (DimHubH.Value * 1.25) > 0 Then
                ' The Y offset and the profile half-width make the mount run from -hub radius to
                ' +DimSW/2. Offset SW/4 - r/2 plus half-width SW/4 + r/2 gives SW/2, where r =
                ' DimHubD*1.25/2. With the defaults the offset is 0.018256, the half-width is
                ' 0.026194 and the outer edge is 0.04445.
                translateVector = New Vector(-DimMThk.Value / 2, DimSW.Value / 4 - DimHubD.Value * 1.25 / 4, DimLen.Value / 2 + DimHubH.Value)
                ' PI/2 about Y sends the extrusion toward -Z, so this mount grows inward from z =
                ' DimLen/2 + DimHubH. With the defaults it runs from 0.085328 back to 0.059531.
                rotateVector = New Vector(0, Math.PI / 2, 0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                sctrMatrix = enbxMatrix * sctrMatrix
                'Create Extrusion
                sg.SetActiveMatrix(New Matrix4X4())
                dPoints = New Collection(Of Position)
                dPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                ' The guard tests DimHubH, which is the extrusion length, but the profile's
                ' thickness is DimMThk.
                MountBox = New Projection3d(New LineString3d(dPoints), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                MountBox.Transform(sctrMatrix)
                SimplePhysical.Outputs("MountBox1") = MountBox
            End If

            'Create component
            If (DimHubH.Value * 1.25) > 0 Then
                ' This is MountBox1's placement with Y and Z negated, which puts it diagonally
                ' opposite.
                translateVector = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                ' -PI/2 sends this mount's extrusion toward +Z, so it grows inward from the
                ' opposite end and mirrors MountBox1.
                rotateVector = New Vector(0, -Math.PI / 2, 0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                sctrMatrix = enbxMatrix * sctrMatrix
                'Create Extrusion
                sg.SetActiveMatrix(New Matrix4X4())
                dPoints = New Collection(Of Position)
                dPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                dPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                MountBox = New Projection3d(New LineString3d(dPoints), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                MountBox.Transform(sctrMatrix)
                SimplePhysical.Outputs("MountBox2") = MountBox
            End If

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)

            If (DimSThk.Value * 0.25) > 0 Then
                ' After the PI flip the first cover layer starts at the body's back face, x =
                ' -DimDep, and extends outward by DimSThk/4. With the defaults that is 0.0174625.
                translateVector = New Vector(-DimDep.Value, 0, 0)
                rotateVector = New Vector(0.0, Math.PI, 0.0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                ' surfCvrMatrix is the identity here. Changing it moves both cover boxes and the
                ' cover cylinder together.
                sctrMatrix = surfCvrMatrix * sctrMatrix
                'Create Extrusion 
                sg.SetActiveMatrix(New Matrix4X4())
                dPoints = New Collection(Of Position)
                dPoints.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                dPoints.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                dPoints.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                dPoints.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                dPoints.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                SurfCvrBox = New Projection3d(New LineString3d(dPoints), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                SurfCvrBox.Transform(sctrMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox1") = SurfCvrBox
            End If

            If (DimSThk.Value * 0.25) > 0 Then
                ' This starts where SurfaceCoverBox1 ends, so the two layers stack without
                ' overlapping. The profile is 70% of DimSW by DimLen.
                translateVector = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                rotateVector = New Vector(0.0, Math.PI, 0.0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                sctrMatrix = surfCvrMatrix * sctrMatrix
                'Create Extrusion 
                sg.SetActiveMatrix(New Matrix4X4())
                dPoints = New Collection(Of Position)
                dPoints.Add(New Position(0, -DimSW.Value * 0.7 / 2, -DimLen.Value * 0.7 / 2, False))
                dPoints.Add(New Position(0, DimSW.Value * 0.7 / 2, -DimLen.Value * 0.7 / 2, False))
                dPoints.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                dPoints.Add(New Position(0, -DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                dPoints.Add(New Position(0, -DimSW.Value * 0.7 / 2, -DimLen.Value * 0.7 / 2, False))
                SurfCvrBox = New Projection3d(New LineString3d(dPoints), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                SurfCvrBox.Transform(sctrMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox2") = SurfCvrBox
            End If

            If (DimSThk.Value * 0.5) > 0 Then
                ' Placed at half the cover thickness beyond the back face. Its radius is
                ' DimLen*0.1, which is 0.012938 with the defaults.
                translateVector = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, 0)
                rotateVector = New Vector(0.0, Math.PI, 0.0)
                ' Pass in translation vector and rotate vector to create transformation matrix. 
                sctrMatrix = GetTransformationMatrix(translateVector, rotateVector)
                sctrMatrix = surfCvrMatrix * sctrMatrix
                'Create Cylinder 
                sg.SetActiveMatrix(New Matrix4X4())
                SurfCvrCyl = sg.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                SurfCvrCyl.Transform(sctrMatrix)
                SimplePhysical.Outputs("SurfaceCylinder1") = SurfCvrCyl
            End If

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            enbxMatrix = GetTransformationMatrix(translateVector, rotateVector)

            translateVector = New Vector(0, 0, 0)
            rotateVector = New Vector(0.0, 0.0, 0.0)
            ' Pass in translation vector and rotate vector to create transformation matrix. 
            surfCvrMatrix = GetTransformationMatrix(translateVector, rotateVector)


        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace intact.
            Throw
        End Try

    End Sub

#End Region

    Public Overrides Sub EvaluateAssembly()

        ' _equipment must be set before any Create or Evaluate call below, because the port
        ' methods read its Part and Matrix.
        Try
            'Capturing the equipment reference to local variable for ease of access.
            _equipment = CType(Occurrence, Equipment)

            'Evaluate Arbitrary Outputs
            If Not DatumPoint1.HasBeenDeletedByUser() Then
                ' A missing output is created, and an existing one is recomputed only while the
                ' user has not taken control of it. Outputs the user deleted are skipped entirely.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' The output can be deleted on its own only once the user controls its behavior.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Evaluate Port Outputs
            If Not CablePort1.HasBeenDeletedByUser() Then
                If CablePort1.Output Is Nothing Then
                    'Output does not exist, so we need to create it
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'Evaluate Port Outputs
            If Not CablePort2.HasBeenDeletedByUser() Then
                If CablePort2.Output Is Nothing Then
                    'Output does not exist, so we need to create it
                    CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If


            'evaluate weights and cg
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            'Rethrow the exception raised by any of the above block/method.
            Throw
        End Try
    End Sub

#Region "Create/Evaluate CablePort1"

    Private Function CreateCablePort1() As BusinessObject

        'Instantiate the CablePort using Equipment API
        Dim outputCablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        'Set the reletive graphic to the CablePort Dummy graphic
        outputCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        ' The new port is evaluated before it is returned, so it already has a location and normal
        ' when first created.
        Dim outputBusinessObject As BusinessObject = outputCablePort

        'Call evaluate port method to adjust the ports dock, SI or WI
        EvaluateCablePort1(outputBusinessObject)

        Return outputBusinessObject
    End Function

    ''' <summary>
    ''' Recomputed on every evaluation that the user does not control, so the port follows changes
    ''' to the hub inputs.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal portObject As BusinessObject)

        'Load the local variables
        Dim outputCablePort As CablePort = CType(portObject, CablePort)

        'If you don’t want the ports to move with the equipment, 
        'you can set the port placement type to constant
        outputCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'Setting the port location vals in LCS
        Dim portTranslateVector As New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        ' This matches the hub cylinder's placement, so the port sits at the hub's +Z end.
        Dim portRotateVector As New Vector(0.0, Math.PI / 2, 0.0)
        'Pass in translation vector and rotate vector to create transformation matrix
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(portTranslateVector, portRotateVector)

        'Set the location of port
        outputCablePort.Location = portMatrix.Origin()
        ' The port normal is taken from the combined matrix's X axis. Both ports use the same
        ' rotation, so their normals point the same way in the equipment frame.
        outputCablePort.NormalVector = portMatrix.XAxis()

    End Sub

#End Region

#Region "Create/Evaluate CablePort2"

    Private Function CreateCablePort2() As BusinessObject

        'Instantiate the CablePort using Equipment API
        Dim outputCablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        'Set the reletive graphic to the CablePort Dummy graphic
        outputCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim outputBusinessObject As BusinessObject = outputCablePort

        'Call evaluate port method to adjust the ports dock, SI or WI
        EvaluateCablePort2(outputBusinessObject)

        Return outputBusinessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal portObject As BusinessObject)

        'Load the local variables
        Dim outputCablePort As CablePort = CType(portObject, CablePort)


        'If you don’t want the ports to move with the equipment, 
        'you can set the port placement type to constant
        outputCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'Setting the port location vals in LCS
        Dim portTranslateVector As New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim portRotateVector As New Vector(0.0, Math.PI / 2, 0.0)
        'Pass in translation vector and rotate vector to create transformation matrix
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(portTranslateVector, portRotateVector)


        'Set the location of port
        outputCablePort.Location = portMatrix.Origin()
        outputCablePort.NormalVector = portMatrix.XAxis()

    End Sub

#End Region

#Region "Create/Evaluate DatumPoint1"

    Private Function CreateDatumPoint1() As BusinessObject
        'create the datum point. 

        Dim newPosition As New Position(0, 0, 0)

        Dim outputShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), newPosition, False)


        Dim outputBusinessObject As BusinessObject = outputShape

        ' Evaluated straight away so a new datum point is placed before it is returned.
        EvaluateDatumPoint1(outputBusinessObject)

        Return outputBusinessObject

    End Function

    Private Sub EvaluateDatumPoint1(ByVal shapeObject As BusinessObject)

        'Setting the output position values in LCS(reletive).
        Dim outputShape As GenericShape = CType(shapeObject, GenericShape)
        ' The datum stays at the equipment's local origin and is reset there on every evaluation
        ' the user does not control.
        Dim newPosition As New Position(0, 0, 0)

        SetChildPositonRelativeToParent(outputShape, newPosition)

    End Sub

#End Region
    Private Function ArcTan(ByVal d As Double) As Double

        ArcTan = Atan(d)

    End Function

#Region "Weight and CG"

    ''' <summary>
    ''' The equipment weight and CG. It evaluates the weights and CG.
    ''' </summary>
    ''' <param name="businessObject">Business object - assembly occurrence.</param>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

#Region "Placement Ports Private Class"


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
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5 and are
            ' 0 for every other class. The combined fields are still copied unchanged.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' FlowDirection is converted to Integer and then widened into a Long field.
            Me.FlowDirection = CType(pipePortDef.FlowDirection, Integer)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' Size and units are kept in separate fields and have to be read together.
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

#End Region

End Class
