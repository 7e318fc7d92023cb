' Defines a parametric equipment symbol. Thirteen double inputs size a set of extruded boxes,
' cylinders and a trapezoid, which ConstructOutputs places in the physical aspect.
' EvaluateAssembly then creates or refreshes a datum point and one cable port on the equipment
' occurrence. Each solid is built at the local origin, rotated and offset by a matrix from
' GetTransformationMatrix, and stored under a fixed output name. Every solid except the trapezoid
' is skipped when its size test is not positive. EvaluateAssembly must store the occurrence in
' _equipment before the port methods run, because they read its part number and placement matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
''' <summary>
''' The geometry blocks in ConstructOutputs add their outputs only when their size checks pass, so
''' the set of named outputs changes with the input values.
''' </summary>
<VariableOutputs(), CacheOption(CacheOptionType.Cached), SymbolVersion("1.0.0.0")> _
Public Class EDSSSDeadEndSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG
    ''' <summary>
    ''' Set at the start of each EvaluateAssembly call. CreateCablePort1 and EvaluateCablePort1 read
    ''' it, so they depend on that assignment having run first.
    ''' </summary>
    Dim _equipment As Ingr.SP3D.Equipment.Middle.Equipment

#Region "Sub-classes"
    ''' <summary>
    ''' Flat snapshot of a PipePortDef: the constructor copies each port attribute into a public
    ''' field of the same meaning.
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
        ''' Copies every value eagerly, so later changes to pipePortDef are not seen through this
        ''' object; NPD is split into its numeric size and its unit text.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth keep a value only for socket terminations and are
            ' zero for every other termination class. The combined fields
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are still copied
            ' unconditionally below.
            If pipePortDef.TerminationClass = PortTerminationClass.Socket Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If

            Me.FlowDirection = pipePortDef.FlowDirection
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
#End Region


#Region "Input definitions"

    ''' <summary>
    ''' Index 1 holds the catalog part; the dimension inputs that follow use indices 2 to 14, in the
    ''' order their values are supplied.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Diameter of each bolt cylinder; the cylinder radius is half of this value.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' Bolts sit at Y = -DimBoltH and +DimBoltH, so the actual horizontal spacing between them is
    ''' twice this value.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble

    ''' <summary>
    ''' Unlike DimBoltH, this is the full vertical spacing: the bolts sit at Z = -DimBoltV/2 and
    ''' +DimBoltV/2.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble

    ''' <summary>
    ''' Outer depth. The enclosure box ends at X = -DimDep, and the surface cover pieces are offset
    ''' from that plane.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble

    ''' <summary>
    ''' Every use of this value is scaled by 1.25, both for the hub cylinder radius and for the
    ''' width of mount body 1.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.01905)>
    Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.022225)>
    Public DimHubDist As InputDouble

    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble

    ''' <summary>
    ''' The enclosure box is extruded by this depth. It is shifted by DimDep - DimInDep, so that its
    ''' far face lands at -DimDep.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.130175)>
    Public DimLen As InputDouble

    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01031875)>
    Public DimMThk As InputDouble

    ''' <summary>
    ''' The surface cover pieces use fixed fractions of this thickness: 0.25, 0.1, 0.65 and the
    ''' offset 0.9.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0508)>
    Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)>
    Public DimWid As InputDouble

#End Region

#Region "Output definitions"
    ''' <summary>
    ''' Hidden, read-only datum output; EvaluateAssembly creates and places it.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.HiddenReadOnly)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Cable port output whose orientation stays user-editable; EvaluateCablePort1 positions it.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.HiddenEditable)>
    Public CablePort1 As AssemblyOutput

#End Region

    ' ----------------------------------------------
    ' part symbol definition
    ' ----------------------------------------------
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Builds a rigid placement from Euler angles in radians (X roll, Y pitch, Z yaw) by way of a
    ''' unit quaternion. No return type is declared, so the Matrix4X4 comes back as Object.
    ''' EvaluateCablePort1 casts it back with CType. Example: Y = π gives q2 = 1 and q0 = q1 = q3 =
    ''' 0, so indices 0, 5 and 10 become -1, 1 and -1. That flips X and Z, which turns a +X
    ''' extrusion into a -X one.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector,
                                            ByVal eulerAngles As Vector)

        Dim sinHalfPitch As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        Dim cosHalfPitch As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim sinHalfYaw As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim cosHalfYaw As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim sinHalfRoll As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim cosHalfRoll As Double = System.Math.Cos(eulerAngles.X / 2.0)

        Dim cosPitchCosYaw As Double = cosHalfPitch * cosHalfYaw
        Dim sinPitchSinYaw As Double = sinHalfPitch * sinHalfYaw
        ' Standard Euler-to-quaternion terms. q0 is the scalar part; q1, q2 and q3 are the X, Y
        ' and Z parts.
        Dim q1 As Double = sinHalfRoll * cosPitchCosYaw - cosHalfRoll * sinPitchSinYaw
        Dim q2 As Double = cosHalfRoll * sinHalfPitch * cosHalfYaw + sinHalfRoll * cosHalfPitch * sinHalfYaw
        Dim q3 As Double = cosHalfRoll * cosHalfPitch * sinHalfYaw - sinHalfRoll * sinHalfPitch * cosHalfYaw
        Dim q0 As Double = cosHalfRoll * cosPitchCosYaw + sinHalfRoll * sinPitchSinYaw

        Dim q0q0 As Double = q0 * q0
        Dim q1q1 As Double = q1 * q1
        Dim q2q2 As Double = q2 * q2
        Dim q3q3 As Double = q3 * q3

        Dim q0q1 As Double = q0 * q1
        Dim q0q2 As Double = q0 * q2
        Dim q0q3 As Double = q0 * q3
        Dim q1q2 As Double = q1 * q2
        Dim q1q3 As Double = q1 * q3
        Dim q2q3 As Double = q2 * q3

        Dim myMatrix As New Matrix4X4()
        ' Indices 0 to 10 hold the rotation taken from the quaternion. For a 90° pitch, q0 = q2 ≈
        ' 0.7071, so index 2 becomes -1 and index 8 becomes +1; -90° reverses both signs.
        myMatrix.SetIndexValue(0, q0q0 + q1q1 - q2q2 - q3q3)
        myMatrix.SetIndexValue(1, (2 * q1q2 + 2 * q0q3))
        myMatrix.SetIndexValue(2, (2 * q1q3 - 2 * q0q2))
        myMatrix.SetIndexValue(3, 0)
        myMatrix.SetIndexValue(4, (2 * q1q2 - 2 * q0q3))
        myMatrix.SetIndexValue(5, q0q0 - q1q1 + q2q2 - q3q3)
        myMatrix.SetIndexValue(6, (2 * q2q3 + 2 * q0q1))
        myMatrix.SetIndexValue(7, 0)
        myMatrix.SetIndexValue(8, (2 * q1q3 + 2 * q0q2))
        myMatrix.SetIndexValue(9, (2 * q2q3 - 2 * q0q1))
        myMatrix.SetIndexValue(10, q0q0 - q1q1 - q2q2 + q3q3)
        myMatrix.SetIndexValue(11, 0)
        ' The translation goes straight into indices 12 to 14, untouched by the angles, and index
        ' 15 = 1 keeps the matrix affine.
        myMatrix.SetIndexValue(12, translation.X)
        myMatrix.SetIndexValue(13, translation.Y)
        myMatrix.SetIndexValue(14, translation.Z)
        myMatrix.SetIndexValue(15, 1.0)

        Return myMatrix

    End Function

    ''' <summary>
    ''' Creates every solid in the physical aspect. Each block follows the same steps: build a
    ''' placement, reset the helper's active matrix to identity, make the shape at the origin,
    ''' transform it, and store it by name. Because the active matrix is reset each time, a shape's
    ''' placement comes only from its own Transform call.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeomHlpr As New SymbolGeometryHelper
            Dim matTransformation As New Matrix4X4()
            Dim mountThicknessStartMatrix As New Matrix4X4()
            Dim surfaceThicknessStartMatrix As New Matrix4X4()
            Dim myTranslation As Vector
            Dim myRotations As Vector
            Dim myGeometry As Ingr.SP3D.Common.Middle.Geometry3d

            'enclosure box
            If (DimDep.Value - (DimDep.Value - DimInDep.Value)) > 0 Then
                ' The test DimDep - (DimDep - DimInDep) reduces to DimInDep, so the enclosure is
                ' drawn whenever DimInDep > 0.
                Dim positions As Collection(Of Position)
                ' Example with defaults: the shift is -(0.0777875 - 0.0682625) = -0.009525. The
                ' 180° flip sends the extrusion toward -X by DimInDep, so the box spans X =
                ' -0.009525 to -0.0777875, ending exactly at -DimDep.
                myTranslation = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                myRotations = New Vector(0.0, 180.0 * System.Math.PI / 180.0, 0.0)
                matTransformation = GetTransformationMatrix(myTranslation, myRotations)

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)
                ' A closed rectangle in the YZ plane at X = 0, DimWid by DimLen, centred on the
                ' origin; the fifth point repeats the first to close it.
                positions.Add(New Position(0.0, -DimWid.Value / 2.0, -DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, DimWid.Value / 2.0, -DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, DimWid.Value / 2.0, DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, -DimWid.Value / 2.0, DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, -DimWid.Value / 2.0, -DimLen.Value / 2.0, False))

                ' The profile is extruded along +X and capped at both ends before the flip is
                ' applied.
                myGeometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimDep.Value - (DimDep.Value - DimInDep.Value)), True)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("BodyBox1") = myGeometry
            End If

            'hub cylinder
            If (DimLen.Value + DimHubH.Value) > 0 Then
                ' The hub sits at X = -DimHubDist on the +Z end of the enclosure. Its length,
                ' DimLen + DimHubH, equals the Z distance from here to the cable port. With
                ' defaults, 0.0650875 + 0.085725 = 0.1508125.
                myTranslation = New Vector(-DimHubDist.Value, 0.0, DimLen.Value / 2.0)
                myRotations = New Vector(0.0, 90.0 * System.Math.PI / 180.0, 0.0)
                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                ' The radius is DimHubD × 1.25 / 2; with the default 0.01905 that gives
                ' 0.01190625.
                myGeometry = symbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimHubD.Value * 1.25 / 2.0, DimLen.Value + DimHubH.Value)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("HubCylinder1") = myGeometry
            End If

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            ' Zero angles give q0 = 1 and q1 = q2 = q3 = 0, so this is the identity matrix. The
            ' products with it below leave each placement unchanged.
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            'bolt 1
            If DimMThk.Value > 0 Then
                ' Bolt 1 goes at (-DimBoltH, -DimBoltV/2) and bolt 2 at (+DimBoltH, +DimBoltV/2),
                ' placing them diagonally opposite. Both are DimMThk long.
                myTranslation = New Vector(0.0, -DimBoltH.Value, -DimBoltV.Value / 2)
                myRotations = New Vector(0.0, 180.0 * System.Math.PI / 180.0, 0.0)
                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                matTransformation = mountThicknessStartMatrix * matTransformation

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                myGeometry = symbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimMThk.Value)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("Bolt1") = myGeometry
            End If
            'bolt 2
            If DimMThk.Value > 0 Then
                myTranslation = New Vector(0.0, DimBoltH.Value, DimBoltV.Value / 2)
                myRotations = New Vector(0.0, 180.0 * System.Math.PI / 180.0, 0.0)
                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                matTransformation = mountThicknessStartMatrix * matTransformation

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                myGeometry = symbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimMThk.Value)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("Bolt2") = myGeometry
            End If

            'mount body 1
            If (DimHubH.Value * 1.25) > 0 Then
                ' Places mount body 1 below the -Z end of the enclosure, at Z = -DimLen/2 -
                ' DimHubH. It is also pushed toward -Y by DimSW/4 - DimHubD × 1.25/4; with
                ' defaults that is -0.0162719.
                myTranslation = New Vector(-DimMThk.Value / 2.0, -DimSW.Value / 4.0 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2.0 - DimHubH.Value)
                ' The -90° pitch reverses the rotation entries of the 90° case, so this mount
                ' extrudes the opposite way to mount body 2.
                myRotations = New Vector(0.0, -90.0 * System.Math.PI / 180.0, 0.0)

                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                matTransformation = mountThicknessStartMatrix * matTransformation

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position)

                positions = New Collection(Of Position)
                ' Profile width along Y is DimSW/2 + DimHubD × 1.25/2, and its thickness along Z
                ' is DimMThk. With defaults, the width is 0.04445 + 0.01190625 = 0.05635625.
                positions.Add(New Position(0.0, -(DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, -DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, (DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, -DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, (DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, -DimMThk.Value / 2.0, False))

                myGeometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("MountBox1") = myGeometry
            End If

            'mount body2
            If (DimHubH.Value * 1.5) > 0 Then
                ' Mount body 2 sits at the +Z end, at Z = DimLen/2 + DimHubH. Its Y offset is
                ' DimWid/2 - DimSW/8; with defaults, 0.04445 - 0.0111125 = 0.0333375.
                myTranslation = New Vector(-DimMThk.Value / 2.0, DimWid.Value / 2 - DimSW.Value / 8.0, DimLen.Value / 2.0 + DimHubH.Value)
                myRotations = New Vector(0.0, 90.0 * System.Math.PI / 180.0, 0.0)
                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                matTransformation = mountThicknessStartMatrix * matTransformation

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position)

                positions = New Collection(Of Position)
                ' This profile is DimSW/4 wide and DimMThk thick, and it is extruded by 1.5 ×
                ' DimHubH instead of 1.25 × DimHubH.
                positions.Add(New Position(0.0, -(DimSW.Value / 4.0) / 2.0, -DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, (DimSW.Value / 4.0) / 2.0, -DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, (DimSW.Value / 4.0) / 2.0, DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 4.0) / 2.0, DimMThk.Value / 2.0, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 4.0) / 2.0, -DimMThk.Value / 2.0, False))

                myGeometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.5, True)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("MountBox2") = myGeometry
            End If

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            'surface cover 1
            If (DimSThk.Value * 0.25) > 0 Then
                ' Cover 1 starts at the enclosure's outer face and the 180° flip sends it toward
                ' -X. With defaults it covers 0.0777875 to 0.0904875 behind the origin.
                myTranslation = New Vector(-DimDep.Value, 0.0, 0.0)
                myRotations = New Vector(0.0, 180.0 * System.Math.PI / 180.0, 0.0)

                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                matTransformation = surfaceThicknessStartMatrix * matTransformation

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position)
                positions = New Collection(Of Position)
                positions.Add(New Position(0.0, -DimSW.Value / 2.0, -DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, DimSW.Value / 2.0, -DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, DimSW.Value / 2.0, DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, -DimSW.Value / 2.0, DimLen.Value / 2.0, False))
                positions.Add(New Position(0.0, -DimSW.Value / 2.0, -DimLen.Value / 2.0, False))
                myGeometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("SurfaceCoverBox1") = myGeometry
            End If

            'surface cover 2
            If (DimSThk.Value * 0.1) > 0 Then
                ' Cover 2 is offset by DimSThk × 0.9 and is 0.1 × DimSThk deep, so its outer end
                ' lies DimSThk beyond -DimDep. Its footprint is 0.6 × DimSW by 0.1 × DimLen.
                myTranslation = New Vector(-DimDep.Value - DimSThk.Value * 0.9, 0.0, 0.0)
                myRotations = New Vector(0.0, 180.0 * System.Math.PI / 180.0, 0.0)

                matTransformation = GetTransformationMatrix(myTranslation, myRotations)
                matTransformation = surfaceThicknessStartMatrix * matTransformation

                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position)
                positions = New Collection(Of Position)
                positions.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2.0, -(DimLen.Value * 0.1) / 2.0, False))
                positions.Add(New Position(0.0, (DimSW.Value * 0.6) / 2.0, -(DimLen.Value * 0.1) / 2.0, False))
                positions.Add(New Position(0.0, (DimSW.Value * 0.6) / 2.0, (DimLen.Value * 0.1) / 2.0, False))
                positions.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2.0, (DimLen.Value * 0.1) / 2.0, False))
                positions.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2.0, -(DimLen.Value * 0.1) / 2.0, False))

                myGeometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.1, True)
                myGeometry.Transform(matTransformation)
                SimplePhysical.Outputs("SurfaceCoverBox2") = myGeometry
            End If

            'surface cover 3 - trapezoid
            Dim capped As Boolean = True
            'trapezoid sides
            myTranslation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0.0, 0.0)
            ' The trapezoid is offset by 0.25 × DimSThk, the depth of cover 1, and its height is
            ' 0.65 × DimSThk. Together these add up to the 0.9 × DimSThk offset used for cover 2.
            myRotations = New Vector(0.0, 180.0 * System.Math.PI / 180.0, 0.0)

            matTransformation = GetTransformationMatrix(myTranslation, myRotations)
            matTransformation = surfaceThicknessStartMatrix * matTransformation

            symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

            ' The arguments are 0.7 × DimSW and 0.7 × DimLen for one face, and 0.7 × DimSW and 0.4
            ' × DimLen for the other. Only the DimLen side narrows.
            myGeometry = symbolGeomHlpr.CreateTrapezoid(Me.OccurrenceConnection, DimSW.Value * 0.7, _
                    DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, capped)
            ' The literal matrix is a cyclic axis permutation with no translation. It reorients
            ' the helper's trapezoid before the flip and offset in matTransformation apply.
            myGeometry.Transform(matTransformation * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, _
                                       1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("SurfaceCoverPrism1") = myGeometry

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            mountThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)

            myTranslation = New Vector(0.0, 0.0, 0.0)
            myRotations = New Vector(0.0, 0.0, 0.0)
            surfaceThicknessStartMatrix = GetTransformationMatrix(myTranslation, myRotations)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Runs after the symbol is computed. Each assembly output follows the same rule: skip it if
    ''' the user deleted it, create it if it is missing, and otherwise re-evaluate it unless the
    ''' user has taken control of it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' The DirectCast throws if the occurrence is not Equipment. That exception, like any
            ' other here, is rethrown unchanged.
            _equipment = DirectCast(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            ' Set datum
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' An output becomes independently deletable only once the user controls its
                ' behaviour. Otherwise it stays tied to the assembly.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Set ports
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If
            'custom weigth
            Me.EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' ---------------------------
    '  Port definitions
    ' ---------------------------

    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' The port is numbered 1 and is tagged with the equipment's part number.
        ' EvaluateCablePort1 then gives it its placement.
        Dim myPort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        myPort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim businessObject As BusinessObject = myPort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim myPort As CablePort = DirectCast(businessObject, CablePort)
        myPort.PortConstraint.PortPlacementType = PortPlacementType.CableChannel

        ' Puts the port at Z = -(DimLen + 2 × DimHubH)/2, the same Z as mount body 1. With
        ' defaults, -(0.130175 + 0.041275)/2 = -0.085725.
        Dim myTranslation As New Vector(-DimHubDist.Value, 0.0, (-DimLen.Value - 2.0 * DimHubH.Value) / 2.0)
        Dim myRotations As New Vector(0.0, 90.0 * System.Math.PI / 180.0, 0.0)

        ' Translate and rotate the port...
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(myTranslation, myRotations), Matrix4X4)

        ' Assign the port location relative to the equipment
        myPort.Location = portMatrix.Origin
        ' The port's location and normal are both taken from the combined matrix, so re-running
        ' this method keeps them in step with the latest inputs.
        myPort.NormalVector = portMatrix.XAxis

    End Sub

    ' ---------------------------
    '  Datum definitions
    ' ---------------------------

    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim myDatum As GenericShape
        Dim shapePosition As New Position(0, 0, 0)
        ' The shape is created at the origin under the Structures aspect with no axis direction;
        ' EvaluateDatumPoint1 sets its final position.
        myDatum = CreateDatumShape("DatumPoint1", Ingr.SP3D.Common.Middle.AspectID.Structures, AxisDirection.XUndefined, shapePosition, False)
        Dim businessObject As BusinessObject = myDatum
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim myDatum As GenericShape = DirectCast(businessObject, GenericShape)
        Dim shapePosition As New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.0)
        ' Re-pins the datum to the parent's origin on each evaluation, so it always sits at the
        ' equipment's reference point.
        Me.SetChildPositonRelativeToParent(myDatum, shapePosition)
    End Sub

    ''' <summary>
    ''' Returns Math.Atan of d in radians, which lies strictly between -π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

#Region "ICustomWeigtCG Interface"
    ''' <summary>
    ''' Weight, COG, list of various parts
    ''' </summary>
    ''' <param name="businessObject">Equipment</param>
    ''' <remarks>Not implemented</remarks>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

End Class
