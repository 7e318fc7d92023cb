' Builds the solid shapes and two placed outputs (a datum point and a cable port) of a parametric
' equipment part from thirteen dimension inputs. ConstructOutputs draws each shape at the origin,
' either as a rectangle in the X=0 plane extruded along +X or as a helper-made cylinder. It then
' moves the shape with a matrix from GetTransformationMatrix and stores it under its own name in
' the Physical aspect, but only when that shape's size expression is positive. EvaluateAssembly
' first caches the occurrence as equipment, which the cable port methods read. It then creates or
' re-evaluates the datum point and cable port unless the user deleted them or controls their
' behavior. The port's offset uses the same dimensions as the hub cylinder, so the two stay
' aligned when inputs change.
Option Strict On

Imports System.Collections.ObjectModel

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The class attributes set the symbol's cache option, allow a varying set of outputs, and give the
''' symbol a version. Varying outputs fits ConstructOutputs, which may leave some shapes out.
''' </summary>
<CacheOption(CType(4, CacheOptionType))> _
<VariableOutputs()>
<Ingr.SP3D.Common.Middle.Services.SymbolVersion("1.0.0.0")>
Public Class EDS2BDeadEndTwoG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    ''' <summary>
    ''' Set at the start of EvaluateAssembly from the occurrence. CreateCablePort1 and
    ''' EvaluateCablePort1 read its part number and matrix, so both depend on EvaluateAssembly
    ''' running first.
    ''' </summary>
    Dim _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    ''' <summary>
    ''' Index 1 is the catalog part; the dimension inputs follow as indices 2 through 14, each with
    ''' a key, a display name and a default value. Every shape size and offset below is computed
    ''' from these values.
    ''' </summary>
    <InputCatalogPart(1)> public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> public DimBoltV As InputDouble
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)> public DimWid As InputDouble

    ''' <summary>
    ''' The datum point and cable port are assembly outputs, not aspect geometry. EvaluateAssembly
    ''' creates, re-evaluates or skips them depending on user deletion and user control.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs fills this aspect's Outputs collection with up to fourteen named solids,
    ''' one per passed size check.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' A flat holder that copies a PipePortDef's end, flange, liner, thickness and flow values into
    ''' plain fields, so they can be read without going back to the definition.
    ''' </summary>
    Private Class PipingPort
        Public ID As String
        Public TerminationClass As Long
        Public TerminationSubClass As Long
        Public PortIndex As Long

        Public PipingOutsideDiameter As Double
        Public PipingInsideDiameter As Double
        Public EndStandard As Long
        Public PressureRating As Long
        Public SchedulePractice As Long
        Public RatingPractice As Long
        Public EndPractice As Long
        Public EndPreparation As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public LinerThicknessAtFaceOfFlange As Double 'Unused
        Public LinerThicknessAtInsideDiameter As Double  'Unused
        Public RaisedFaceOrSocketDiameter As Double
        Public ReinforcedWallThickness As Double
        Public ScheduleThickness As Long
        Public SeatingOrGrooveOrSocketDepth As Double
        Public WallThicknessOrGrooveSetback As Double

        Public FlangeProjectionOrSocketOffset As Double
        Public FlangeProjection As Double
        Public SeatingDepth As Double

        Public FlowDirection As Long
        Public NPD As Double
        Public NPDUnitType As String
        Public PipingPointBasis As Long

        ''' <summary>
        ''' Every field is copied directly from the definition. The exceptions are FlangeProjection
        ''' and SeatingDepth, which depend on the termination class, and NPD, which is split into a
        ''' size and a unit string.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' FlangeProjection and SeatingDepth take the definition's projection-or-offset and
            ' seating-or-socket depth only when TerminationClass is 5. Any other class leaves both
            ' at zero, while the combined fields keep the raw values either way.
            If pipePortDef.TerminationClass = 5 Then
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
            ' The nominal diameter is stored as a bare number plus its units text, so callers must
            ' read NPDUnitType to interpret NPD.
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

    ''' <summary>
    ''' Turns Euler angles (radians, in X, Y, Z) into a quaternion using half-angle sines and
    ''' cosines. It then expands that quaternion into the rotation part of a 4x4 matrix and places
    ''' the translation in the last row. The result is returned as Object, so every caller casts it
    ''' back to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object

        ' Use a direct cosine matrix to create a transformation matrix from the given parameters
        '     -- The translation vector is used for the fourth row of the transformation matrix
        '     -- The euler angles are used to deterimine the rotational matrix


        ' Use DCM matrix calcuations to deterimine the components for the rotationMatrix
        Dim sinAngle2 As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosAngle2 As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sinAngle3 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosAngle3 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sinAngle1 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosAngle1 As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim prod_cang2_cang3 As Double = cosAngle2 * cosAngle3
        Dim prod_sang2_sang3 As Double = sinAngle2 * sinAngle3

        ' r0 is the scalar part and r1, r2 and r3 the vector part of the quaternion. With all
        ' angles zero, only r0 is 1 and the rotation block comes out as identity, which the
        ' composite matrices below rely on.
        Dim r1 As Double = sinAngle1 * prod_cang2_cang3 - cosAngle1 * prod_sang2_sang3
        Dim r2 As Double = cosAngle1 * sinAngle2 * cosAngle3 + sinAngle1 * cosAngle2 * sinAngle3
        Dim r3 As Double = cosAngle1 * cosAngle2 * sinAngle3 - sinAngle1 * sinAngle2 * cosAngle3
        Dim r0 As Double = cosAngle1 * prod_cang2_cang3 + sinAngle1 * prod_sang2_sang3

        ' Elements 0-2, 4-6 and 8-10 hold the rotated X, Y and Z axis rows. For angles (0, PI, 0):
        ' sin(Y/2)=1 and cos(Y/2)=0, giving r2=1 and r0=r1=r3=0, so the rows are (-1,0,0), (0,1,0)
        ' and (0,0,-1), a half turn about Y. For (0, PI/2, 0): r0=r2≈0.7071, so the X row becomes
        ' (0,0,-1) and the Z row (1,0,0).
        Dim transformationMatrix As Matrix4X4 = New Matrix4X4()
        'X Axis
        transformationMatrix.SetIndexValue(0, (r0 * r0 + r1 * r1 - r2 * r2 - r3 * r3))
        transformationMatrix.SetIndexValue(1, (2 * r1 * r2 + 2 * r0 * r3))
        transformationMatrix.SetIndexValue(2, (2 * r1 * r3 - 2 * r0 * r2))
        transformationMatrix.SetIndexValue(3, (0))
        'Y Axis
        transformationMatrix.SetIndexValue(4, (2 * r1 * r2 - 2 * r0 * r3))
        transformationMatrix.SetIndexValue(5, (r0 * r0 - r1 * r1 + r2 * r2 - r3 * r3))
        transformationMatrix.SetIndexValue(6, (2 * r2 * r3 + 2 * r0 * r1))
        transformationMatrix.SetIndexValue(7, (0))
        'Z Axis
        transformationMatrix.SetIndexValue(8, (2 * r1 * r3 + 2 * r0 * r2))
        transformationMatrix.SetIndexValue(9, (2 * r2 * r3 - 2 * r0 * r1))
        transformationMatrix.SetIndexValue(10, (r0 * r0 - r1 * r1 - r2 * r2 + r3 * r3))
        transformationMatrix.SetIndexValue(11, (0))
        'Translation
        transformationMatrix.SetIndexValue(12, (translation.X))
        transformationMatrix.SetIndexValue(13, (translation.Y))
        transformationMatrix.SetIndexValue(14, (translation.Z))
        ' Element 15 is set to 1 and elements 3, 7 and 11 to 0, so the matrix is a rigid move with
        ' the translation in elements 12-14.
        transformationMatrix.SetIndexValue(15, (1))

        Return transformationMatrix

    End Function

    ''' <summary>
    ''' Builds the Physical aspect's solids. Each shape is made in local coordinates, transformed,
    ''' then stored by name. A shape whose size expression is zero or negative is skipped and gets
    ''' no output under that name.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            ' One helper is reused for every cylinder. Its active matrix is reset before each
            ' cylinder so no earlier placement carries over.
            Dim symbolGeometryHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper

            ' Define Matrix4X4 objects and translation and angle vectors to be used in the calculation of possible multiple transformation matrices
            Dim geom3dTransformationMatrix As New Matrix4X4()
            ' translationVec and anglesVec are refilled before every GetTransformationMatrix call.
            ' The three composite matrices hold a group offset that is multiplied into each part's
            ' own matrix.
            Dim translationVec As Vector
            Dim anglesVec As Vector
            Dim compositeTransformationMatrix As New Matrix4X4()
            Dim compositeTransformationMatrix2 As New Matrix4X4()
            Dim compositeTransformationMatrix3 As New Matrix4X4()

            'Custom Geometry
            Dim Geom3d As Geometry3d
            Dim LineStringPts As Collection(Of Position)
            Dim extrusionLength As Double


            'Enclosure Box

            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then

                ' The size check reduces to DimInDep > 0, and the extrusion length below also
                ' equals DimInDep. With the defaults, the box is shifted to x = -(0.0777875 -
                ' 0.0682625) = -0.009525. The half turn about Y flips its +X extrusion, so its far
                ' face lands at x = -DimDep.
                translationVec = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                ' Rectangle extrusions are built from explicit points and do not use the helper.
                ' The active matrix is still reset here, as it is before every shape.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Five points close a DimWid-by-DimLen rectangle centred on the origin in the X=0
                ' plane, with width along Y and length along Z.
                LineStringPts = New Collection(Of Position)()
                LineStringPts.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False)) ' create an n-sided polygon
                ' extrusionLength holds only the extrusion length of the current part and is reassigned
                ' before each use.
                extrusionLength = DimDep.Value - (DimDep.Value - DimInDep.Value)
                ' The rectangle is extruded along +X by extrusionLength. The True argument is
                ' passed for every extrusion in this method.
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                ' The shape's placement comes only from this matrix, applied after the shape is
                ' built at the origin.
                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("BodyBox1") = Geom3d

            End If

            'Hub
            If DimLen.Value + DimHubH.Value > 0 Then

                ' The hub axis is turned a quarter turn about Y and moved back by DimHubDist. With
                ' the defaults, it starts at z = DimLen/2 = 0.064690625. Its length of 0.12938125
                ' + 0.0206375 = 0.15001875 carries it past the opposite face by DimHubH, which is
                ' the point EvaluateCablePort1 uses for the port.
                translationVec = New Vector(-DimHubDist.Value, 0, DimLen.Value / 2)
                anglesVec = New Vector(0, System.Math.PI / 2, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The radius is 1.25 times half the hub diameter. With the default 0.0127 that
                ' gives 0.0079375, slightly larger than the nominal hub.
                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + DimHubH.Value)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("HubCylinder1") = Geom3d

            End If

            'Bolts

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            ' Zero translation and zero angles give an identity matrix. Multiplying by it below
            ' leaves each bolt and mounting box at its own placement.
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            ' Both bolts share this check, so a mount thickness of zero or less removes both
            ' together.
            If DimMThk.Value > 0 Then

                ' The two bolts sit diagonally opposite each other: this one at (0, +DimBoltH,
                ' +DimBoltV/2) and the next at (0, -DimBoltH, -DimBoltV/2). With the defaults,
                ' that is ±0.0333375 in Y and ±0.0746125 in Z.
                translationVec = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The bolt radius is half DimBoltDia (0.004365625 by default), and its length
                ' equals the mount thickness.
                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("Bolt1") = Geom3d

            End If

            If DimMThk.Value > 0 Then

                ' Mirror of Bolt1 through the origin in Y and Z, with the same size and half-turn
                ' orientation.
                translationVec = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("Bolt2") = Geom3d

            End If

            'Mounting Box

            If DimHubH.Value * 1.25 > 0 Then

                ' Placed half a mount thickness back in X and just past the hub end in Z. With the
                ' defaults, Y = -0.0111125 + 0.04445 = 0.0333375 and Z = 0.064690625 + 0.0206375 =
                ' 0.085328125. The check DimHubH * 1.25 > 0 is the same as DimHubH > 0.
                translationVec = New Vector(-DimMThk.Value / 2, -DimSW.Value / 8 + DimSW.Value * 0.5, DimLen.Value / 2 + DimHubH.Value)
                anglesVec = New Vector(0, System.Math.PI / 2, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                LineStringPts = New Collection(Of Position)()
                ' The rectangle is a quarter of DimSW wide in Y (0.022225 by default) and DimMThk
                ' tall in Z, centred on the origin.
                LineStringPts.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value / 4 / 2, -DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value / 4 / 2, DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False)) ' create an n-sided polygon
                ' The tab depth is 1.25 times the hub height: 0.0206375 * 1.25 = 0.025796875 with
                ' the defaults.
                extrusionLength = DimHubH.Value * 1.25
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("MountBox1") = Geom3d

            End If

            If DimHubH.Value * 1.25 > 0 Then

                ' This tab is at the opposite Z end, Z = -(DimLen/2 + DimHubH), and is turned
                ' -PI/2 instead of +PI/2. Its extrusion therefore points the opposite way along Z
                ' from MountBox1. With the defaults, Y = -0.022225 + 0.00396875 = -0.01825625.
                translationVec = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                anglesVec = New Vector(0, -System.Math.PI / 2, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                LineStringPts = New Collection(Of Position)()
                ' The full width in Y is DimSW/2 plus the enlarged hub radius: 0.04445 + 0.0079375
                ' = 0.0523875 with the defaults. The points use half of that, 0.02619375, either
                ' side of centre.
                LineStringPts.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False)) ' create an n-sided polygon
                extrusionLength = DimHubH.Value * 1.25
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("MountBox2") = Geom3d

            End If

            'Surface Cover Box Group 1 (+Y)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            ' Group 1 is shifted toward +Y by half the gap between enclosure width and cover
            ' width: -0.04445 + 0.09128125 = 0.04683125 with the defaults. This keeps the cover's
            ' outer edge flush with the enclosure's +Y side.
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            ' The first cover plate starts at x = -DimDep, the enclosure's back face. It is
            ' flipped by the half turn so its quarter-DimSThk thickness (0.0174625 by default)
            ' extends further in -X.
            If DimSThk.Value * 0.25 > 0 Then

                translationVec = New Vector(-DimDep.Value, 0, 0)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix2 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                LineStringPts = New Collection(Of Position)()
                LineStringPts.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False)) ' create an n-sided polygon
                extrusionLength = DimSThk.Value * 0.25
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("SurfaceCoverBox1") = Geom3d

            End If

            If DimSThk.Value * 0.25 > 0 Then

                ' The second, smaller plate starts where the first ends, at x = -DimDep -
                ' DimSThk/4, so the two stack without overlap.
                translationVec = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix2 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                LineStringPts = New Collection(Of Position)()
                ' This plate is 70% of the cover width and length: 0.06223 by 0.090566875 with the
                ' defaults.
                LineStringPts.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False)) ' create an n-sided polygon
                extrusionLength = DimSThk.Value * 0.25
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("SurfaceCoverBox2") = Geom3d

            End If

            'Surface Cylinders (+Y)
            If DimSThk.Value * 0.5 > 0 Then

                ' Each cylinder starts at x = -DimDep - DimSThk/2, the outer face of the two
                ' stacked plates, and runs another half DimSThk out. The pair sits at z = ±0.15 *
                ' DimLen (±0.0194071875 by default).
                translationVec = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, DimLen.Value * 0.15)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix2 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The radius is a tenth of DimLen (0.012938125 by default), and the length is half
                ' the cover thickness (0.034925).
                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("SurfaceCylinder1") = Geom3d

            End If

            If DimSThk.Value * 0.5 > 0 Then

                ' Same as SurfaceCylinder1 but at -0.15 * DimLen in Z.
                translationVec = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, -DimLen.Value * 0.15)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix2 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("SurfaceCylinder2") = Geom3d

            End If

            'Surface Cover Box Group 2 (-Y)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            ' Group 2 uses the negated offset, -0.04683125 with the defaults, so its parts mirror
            ' Group 1 onto the enclosure's -Y side.
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            ' Group 2 builds its cylinders before its plates. Their offsets and sizes match Group
            ' 1, and only the composite matrix and output names differ.
            If DimSThk.Value * 0.5 > 0 Then

                translationVec = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, DimLen.Value * 0.15)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix3 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("Surface2Cylinder1") = Geom3d

            End If

            If DimSThk.Value * 0.5 > 0 Then

                translationVec = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, -DimLen.Value * 0.15)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix3 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Geom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("Surface2Cylinder2") = Geom3d

            End If

            ' Matches SurfaceCoverBox1, but is shifted by the Group 2 offset and stored under its
            ' own name.
            If DimSThk.Value * 0.25 > 0 Then

                translationVec = New Vector(-DimDep.Value, 0, 0)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix3 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                LineStringPts = New Collection(Of Position)()
                LineStringPts.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                LineStringPts.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False)) ' create an n-sided polygon
                extrusionLength = DimSThk.Value * 0.25
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("SurfaceCover2Box1") = Geom3d


            End If

            ' Matches SurfaceCoverBox2 (the 70% plate stacked on the first), placed on the -Y
            ' side.
            If DimSThk.Value * 0.25 > 0 Then

                translationVec = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                anglesVec = New Vector(0, System.Math.PI, 0)
                geom3dTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
                geom3dTransformationMatrix = compositeTransformationMatrix3 * geom3dTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                LineStringPts = New Collection(Of Position)()
                LineStringPts.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
                LineStringPts.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
                LineStringPts.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False)) ' create an n-sided polygon
                extrusionLength = DimSThk.Value * 0.25
                Geom3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(LineStringPts), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), extrusionLength, True)

                Geom3d.Transform(geom3dTransformationMatrix)
                Me.SimplePhysical.Outputs("SurfaceCover2Box2") = Geom3d

            End If

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

            translationVec = New Vector(0, 0, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix2 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)
            translationVec = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            anglesVec = New Vector(0, 0, 0)
            compositeTransformationMatrix3 = CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the assembly outputs in a fixed order: cache the equipment, then the datum point, then
    ''' the cable port, then weight and centre of gravity. The cable port methods depend on the
    ''' cached equipment from the first step.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try

            ' Must run before CreateCablePort1 or EvaluateCablePort1, since both read this field.
            _equipment = CType(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            'Create outputs
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A missing output is created, and creation also performs the first evaluation. An
                ' existing one is re-evaluated only while the user has not taken control of its
                ' behavior, so user changes are kept.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output can be deleted on its own only when the user controls its behavior.
                ' This is recomputed on every evaluation, so it follows changes in that control.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same create, re-evaluate or leave rule as the datum point, applied to the cable
            ' port.
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Define the WeightCG aspect
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Creates cable port index 1 for the cached equipment, tagged with the equipment part's
    ''' number. It then evaluates the new port once so it is placed before being returned as the
    ''' output.
    ''' </summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject

        Dim port As New Ingr.SP3D.Equipment.Middle.CablePort(Me._equipment.Part.PartNumber, 1, Me._equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim portBo As Ingr.SP3D.Common.Middle.BusinessObject = CType(port, Ingr.SP3D.Common.Middle.BusinessObject)
        ' Placement is done by the same method that later re-evaluations use, so a new port and a
        ' re-evaluated one land in the same spot.
        EvaluateCablePort1(portBo)

        Return portBo

    End Function

    ''' <summary>
    ''' Places the port from the current inputs in model coordinates by combining the equipment
    ''' matrix with a local offset and rotation. It is called both on creation and on later
    ''' evaluations that the user does not control.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)

        Dim port As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)

        port.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)

        ' The Z offset -(DimLen + 2*DimHubH)/2 equals -(DimLen/2 + DimHubH): -0.085328125 with the
        ' defaults. That is the hub cylinder's start z (DimLen/2) minus its length (DimLen +
        ' DimHubH), so the port sits at the hub's far end, DimHubDist back in X.
        Dim translationVec As New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim anglesVec As New Vector(0, System.Math.PI / 2, 0)
        ' Multiplying by the equipment matrix carries the local offset into the equipment's
        ' current placement, so the port follows moves and rotations of the occurrence.
        Dim portMatrix As Matrix4X4 = Me._equipment.Matrix * CType(Me.GetTransformationMatrix(translationVec, anglesVec), Matrix4X4)

        port.Location = portMatrix.Origin
        ' The normal comes from the X axis of the combined matrix. For the quarter turn about Y,
        ' the local X row is (0,0,-1) before the equipment matrix is applied.
        port.NormalVector = portMatrix.XAxis

    End Sub


    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin with the given aspect and axis
    ''' direction, then evaluates it once before returning it as the output.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject

        'create position
        Dim position As New Position(0, 0, 0)

        ' The aspect and axis direction are passed as raw enumeration casts, and the final False
        ' is handed to CreateDatumShape as given.
        Dim genShape As Ingr.SP3D.Equipment.Middle.GenericShape = MyBase.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), position, False)
        Dim genShapeBo As BusinessObject = CType(genShape, BusinessObject)
        EvaluateDatumPoint1(genShapeBo)

        Return genShapeBo

    End Function


    ''' <summary>
    ''' Resets the datum shape's position relative to its parent to the origin on every evaluation.
    ''' This holds it at the equipment origin unless the user has taken control.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim genShape As Ingr.SP3D.Equipment.Middle.GenericShape = CType(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)

        'create the child relative position
        Dim position As New Position(0, 0, 0)
        'set position on child
        MyBase.SetChildPositonRelativeToParent(genShape, position)

    End Sub
    ''' <summary>
    ''' Returns the arc tangent of the input value
    ''' </summary>
    ''' <param name="d">The value to calculate the arctan of</param>
    ''' <returns>arctan of the input value as Double</returns>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG. EvaluateAssembly calls it last, passing the occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
