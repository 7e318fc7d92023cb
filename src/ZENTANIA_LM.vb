Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
''' <summary>
''' Most Physical outputs are written only when their guard passes, so the set of outputs varies
''' with the inputs.
''' </summary>
<Ingr.SP3D.Common.Middle.Services.SymbolVersionAttribute("1.0.0.0"), Ingr.SP3D.Common.Middle.CacheOption(CType(4, CacheOptionType)), Ingr.SP3D.Common.Middle.VariableOutputsAttribute()>
Public Class ZENTANIA_LM
    Inherits EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    'Member variable to store the equipment
    Private _equipment As Equipment

    'Port Input
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' DimA appears only as DimA * 0.15, DimA * 0.5 and the difference DimA - DimB, which is
    ''' 0.050038 with defaults. That difference narrows the back box and the bottom trapezoid to
    ''' DimB - (DimA - DimB) = 1.258062, and it sets the widths of the twelve mounting boxes.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 1.358138)> Public DimA As InputDouble 'B
    ''' <summary>
    ''' DimB is both the guard and the length for the three conduit cylinders, 1.3081 with defaults.
    ''' Every cable port sits at Z = +DimB / 2 or -DimB / 2, which is ±0.65405. The switch
    ''' trapezoid, the switch cylinder and the side boxes measure their Z from -DimB / 2.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 1.3081)> Public DimB As InputDouble 'G
    ''' <summary>
    ''' DimC scales Z placements and sizes. The front cylinders sit at 0.125, 0.2, 0.275 and 0.35 of
    ''' DimC, and the hinge boxes at ±0.375 * DimC = ±0.507492. DimC is also the full Z size of the
    ''' mid box, 1.353312, and it sizes the switch trapezoid and the switch cylinder.
    ''' </summary>
    <InputDouble(4, "DimC", "C", 1.353312)> Public DimC As InputDouble 'H
    ''' <summary>
    ''' DimD is used only by the mounting boxes. Box 1 of each group is centred on Y = DimD / 2 =
    ''' 0.1524 inside its frame, and the Mount2 and Mount4 frames move their whole group by -DimD.
    ''' </summary>
    <InputDouble(5, "DimD", "D", 0.3048)> Public DimD As InputDouble 'D
    ''' <summary>
    ''' DimE sizes the back box width (0.8 * DimE), the bottom trapezoid, the full mid box width and
    ''' the side box sweep. The side boxes are written only while DimE * 0.2 &gt; 0, which holds
    ''' exactly when DimE &gt; 0.
    ''' </summary>
    <InputDouble(6, "DimE", "E", 0.45466)> Public DimE As InputDouble 'A
    ''' <summary>
    ''' DimF places the hinge boxes at Y = DimF / 2 = 0.261366 and the switch cylinder at Y =
    ''' -0.261366. The value (DimF - DimE) / 2 = 0.034036 sizes the switch trapezoid and forms part
    ''' of the switch cylinder length.
    ''' </summary>
    <InputDouble(7, "DimF", "F", 0.522732)> Public DimF As InputDouble 'A
    ''' <summary>
    ''' DimG appears only in DimG - DimM, which is 0.050038 with defaults. The four front cylinders
    ''' are written only when DimG is greater than DimM, and that difference is also their length.
    ''' </summary>
    <InputDouble(8, "DimG", "G", 0.381)> Public DimG As InputDouble
    ''' <summary>
    ''' DimJ sets the conduit and front cylinder sizes. ConduitCylinder1 and the four front
    ''' cylinders get DimJ / 4 = 0.0254, and ConduitCylinder2 and ConduitCylinder3 get DimJ / 2 =
    ''' 0.0508. No guard tests DimJ.
    ''' </summary>
    <InputDouble(9, "DimJ", "J", 0.1016)> Public DimJ As InputDouble
    ''' <summary>
    ''' -DimK = -0.1016 is the X of ConduitCylinder2, ConduitCylinder3 and cable ports 1, 2, 5 and
    ''' 6. The same offset is written in both the body shapes and the port placements, so a change
    ''' has to be made in both places to keep them aligned.
    ''' </summary>
    <InputDouble(10, "DimK", "K", 0.1016)> Public DimK As InputDouble
    ''' <summary>
    ''' DimL spreads the conduit entries on Y. ConduitCylinder2 and ports 1 and 2 sit at -DimL =
    ''' -0.0889, ConduitCylinder3 and ports 5 and 6 at +0.0889, and the front cylinders at DimL / 2
    ''' = 0.04445.
    ''' </summary>
    <InputDouble(11, "DimL", "L", 0.0889)> Public DimL As InputDouble
    ''' <summary>
    ''' DimM carries the label G, the same as DimG. They remain separate inputs by index and
    ''' name.
    ''' </summary>
    <InputDouble(12, "DimM", "G", 0.330962)> Public DimM As InputDouble
    ''' <summary>
    ''' DimN is the Z of both side mounting boxes, measured from -DimB / 2: -0.65405 + 1.0541 =
    ''' 0.40005 with defaults.
    ''' </summary>
    <InputDouble(13, "DimN", "N", 1.0541)> Public DimN As InputDouble
    ''' <summary>
    ''' DimO enters only the side box Y offsets, written as (DimF - DimO) / 2 + DimO / 2. With
    ''' defaults that is 0.027686 + 0.23368 = 0.261366.
    ''' </summary>
    <InputDouble(14, "DimO", "O", 0.46736)> Public DimO As InputDouble
    ''' <summary>
    ''' DimP is the Z of the switch trapezoid and the switch cylinder, measured from -DimB / 2:
    ''' -0.65405 + 0.758952 = 0.104902 with defaults.
    ''' </summary>
    <InputDouble(15, "DimP", "P", 0.758952)> Public DimP As InputDouble
    ''' <summary>
    ''' DimV shifts ConduitCylinder1 and cable ports 3 and 4 along X.
    ''' </summary>
    <InputDouble(16, "DimV", "Conduit Entry Vertical Distance", 0.034036)> Public DimV As InputDouble

    'Points
    <AssemblyOutput(1, "DatumPoint1")> <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Outputs 2 to 7 hold cable ports with indices 1 to 6.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' EvaluateAssembly fills each cable port output with CreateCablePortN the first time it finds
    ''' the output empty. After that it refreshes the port with EvaluateCablePortN, unless the user
    ''' has deleted the port or taken control of it.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort3 As AssemblyOutput
    <AssemblyOutput(5, "CablePort4")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort4 As AssemblyOutput
    <AssemblyOutput(6, "CablePort5")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort5 As AssemblyOutput
    <AssemblyOutput(7, "CablePort6")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort6 As AssemblyOutput
    'Simple Physical Aspect 
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' The attributes on the fields above declare the inputs, outputs and aspect, so the
    ''' constructor has nothing to set.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Builds a placement matrix from a translation and XYZ Euler angles in radians. The angles
    ''' become a quaternion (x, y, z, w), which is expanded into the rotation in elements 0-10.
    ''' The translation goes in elements 12-14 and element 15 is 1. No return type is declared,
    ''' so the result is typed Object and callers assign or CType it to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' XYZ Euler transformation
        Dim s2 As Double = System.Math.Sin(eulerAngles.Y / 2)
        ' Each angle is halved because a turn of θ about one axis is the quaternion with
        ' components sin(θ / 2) and cos(θ / 2). s2 and c2 come from Y, s3 and c3 from Z, and s1
        ' and c1 from X.
        Dim c2 As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim s3 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim c3 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim s1 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim c1 As Double = System.Math.Cos(eulerAngles.X / 2)
        ' Both x and w below use these two products, so they are computed once here.
        Dim mulC2C3 As Double = c2 * c3
        Dim mulS2S3 As Double = s2 * s3
        ' x, y, z and w are the components of the product qz · qy · qx of the three single-axis
        ' quaternions. A point is therefore turned about X first, then Y, then Z, all about fixed
        ' axes. With every angle 0 this gives x = y = z = 0 and w = 1.
        Dim x As Double = (s1 * mulC2C3) - (c1 * mulS2S3)
        Dim y As Double = (c1 * s2 * c3) + (s1 * c2 * s3)
        Dim z As Double = (c1 * c2 * s3) - (s1 * s2 * c3)
        ' Worked example for Y = π alone: s2 = 1, c2 = 0, s1 = s3 = 0 and c1 = c3 = 1, so x =
        ' 0, y = 1, z = 0, w = 0. The diagonal then comes out as -1, 1, -1, which negates X
        ' and Z and keeps Y.
        Dim w As Double = (c1 * mulC2C3) + (s1 * mulS2S3)
        ' Every one of the sixteen elements is set explicitly below, so the starting contents of
        ' the new matrix never matter.
        Dim matrix As New Matrix4X4()
        ' For Y = π/2 alone, y = w = 0.7071 and x = z = 0, so elements 0-2 become (0, 0, -1)
        ' and elements 8-10 become (1, 0, 0).
        matrix.SetIndexValue(0, ((((w * w) + (x * x)) - (y * y)) - (z * z)))
        ' Elements 0-2 are the image of the local X axis. For a Z turn of -π/2 alone, z = -0.7071
        ' and w = 0.7071, so element 1 = 2wz = -1 and elements 0-2 become (0, -1, 0). The hinge
        ' boxes use this case.
        matrix.SetIndexValue(1, ((2 * x * y) + (2 * w * z)))
        matrix.SetIndexValue(2, ((2 * x * z) - (2 * w * y)))
        ' Elements 3, 7 and 11 stay 0, so the matrix has no projective part.
        matrix.SetIndexValue(3, 0)
        ' Elements 4-6 are the image of the local Y axis. A Z turn of -π/2 makes them (1, 0, 0),
        ' and a Z turn of +π/2, as used by the switch cylinder and SideMountBox1, makes them (-1,
        ' 0, 0).
        matrix.SetIndexValue(4, ((2 * x * y) - (2 * w * z)))
        matrix.SetIndexValue(5, ((((w * w) - (x * x)) + (y * y)) - (z * z)))
        matrix.SetIndexValue(6, ((2 * y * z) + (2 * w * x)))
        matrix.SetIndexValue(7, 0)
        ' Elements 8-10 are the image of the local Z axis. A pure Z turn leaves them at (0, 0, 1):
        ' x = y = 0 zeroes elements 8 and 9, and element 10 = w² + z² = 1.
        matrix.SetIndexValue(8, ((2 * x * z) + (2 * w * y)))
        matrix.SetIndexValue(9, ((2 * y * z) - (2 * w * x)))
        matrix.SetIndexValue(10, ((((w * w) - (x * x)) - (y * y)) + (z * z)))
        matrix.SetIndexValue(11, 0)
        ' The translation is stored as given and is not rotated by the angles.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        ' Element 15 = 1 keeps the homogeneous weight of transformed points at 1, so elements
        ' 12-14 shift positions without scaling them.
        matrix.SetIndexValue(15, 1)
        Return matrix
    End Function
    ''' <summary>
    ''' Builds the Physical aspect from the catalog dimensions. Each shape is made in local
    ''' coordinates and placed by Transform. Most shapes are guarded, so a zero or negative size
    ''' leaves that output out. The two trapezoids have no guard and are always written.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' Every shape is built inside this Try and the Catch only rethrows. An exception in one
        ' shape therefore leaves all later outputs of this pass unwritten.
        Try
            ' One helper serves every cylinder and trapezoid. Its active matrix is reset before
            ' each shape, so no placement carries over from one shape to the next.
            Dim symbolGeomHelper As New SymbolGeometryHelper
            ' Every shape block assigns this variable before reading it, so its initial value is
            ' never used.
            Dim trnsMtxShape As New Matrix4X4
            ' The anchor-0 call below replaces this matrix before any shape reads it.
            Dim transformationmatrix As New Matrix4X4()
            ' Each of the four mount frames and the side frame is assigned once, just before the
            ' group of boxes that uses it. No other shape reads these matrices.
            Dim trnsMtxMount1 As New Matrix4X4
            Dim trnsMtxMount2 As New Matrix4X4
            Dim trnsMtxMount3 As New Matrix4X4
            Dim trnsMtxMount4 As New Matrix4X4
            Dim trnsMtxSideMount As New Matrix4X4
            Dim translation As New Vector(0, 0, 0)
            ' With both vectors zero, GetTransformationMatrix returns the identity. Every
            ' half-angle sine is 0 and every cosine 1, so w = 1 and x = y = z = 0, the diagonal is
            ' 1 and elements 12-14 are 0. Each later transformationmatrix * trnsMtxShape product
            ' therefore leaves the shape matrix unchanged.
            Dim eulerangles As New Vector(0, 0, 0)
            ' One variable is reused for every shape. Each assignment to SimplePhysical.Outputs
            ' takes the current object before the variable is pointed at the next shape.
            Dim myGeometry As Geometry3d
            ' Each profile gets a new collection, so points from an earlier shape never reach the
            ' next LineString3d.
            Dim myPointCol As Collection(Of Position)

            'Anchor 0
            transformationmatrix = GetTransformationMatrix(translation, eulerangles)
            ' DimM * 0.45 > 0 holds exactly when DimM > 0.
            If DimM.Value * 0.45 > 0 Then
                ' Create back box
                translation = New Vector(-DimM.Value * 0.05, 0, 0)
                ' Y = π turns the local +X sweep toward -X. With defaults the back box then runs
                ' from X = -0.0165481 to -0.0165481 - 0.1489329 = -0.165481, which is -DimM / 2.
                ' The Z flip leaves the symmetric profile as it was.
                eulerangles = New Vector(0, Math.PI, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                ' Each shape resets the helper's active matrix before it is created. Its
                ' placement then comes only from the Transform call that follows.
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' Five points make the closed rectangle: the four corners and then the first
                ' corner again.
                myPointCol = New Collection(Of Position)
                ' Profile with defaults: half-width DimE * 0.4 = 0.181864 in Y and half-height
                ' (1.3081 - 0.050038) / 2 = 0.629031 in Z.
                myPointCol.Add(New Position(0, -(DimE.Value * 0.8 / 2), -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                myPointCol.Add(New Position(0, (DimE.Value * 0.8 / 2), -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                myPointCol.Add(New Position(0, (DimE.Value * 0.8 / 2), (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                myPointCol.Add(New Position(0, -(DimE.Value * 0.8 / 2), (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                myPointCol.Add(New Position(0, -(DimE.Value * 0.8 / 2), -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False)) ' repeat the first point To create a closed figure

                ' The profile lies in the YZ plane at X = 0 and is swept along +X by DimM *
                ' 0.45, which is 0.1489329 with defaults.
                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimM.Value * 0.45, True)
                myGeometry.Transform(trnsMtxShape)
                ' ConstructOutputs uses 28 distinct output names. Only FrontPrism1 and FrontPrism2
                ' are written on every pass; each of the others is written only when its guard
                ' passes.
                SimplePhysical.Outputs("BackBox1") = myGeometry

            End If
            'Anchor 1
            If DimB.Value > 0 Then
                ' Create cylinder For conduit
                translation = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
                ' The translation just above equals cable port 3's, and this turn matches every
                ' port's, so the cylinder uses the same local placement matrix as port 3. Port 4
                ' lies DimB = 1.3081 away on Z, which equals this cylinder's length.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)

                ' The anchor matrix is the identity, so this product leaves trnsMtxShape as it was
                ' built. If the anchor-0 vectors ever become non-zero, every body shape moves with
                ' them, but the cable ports do not, because they never use this matrix.
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                'Rotate the cylinder so its axis aligns with the X axis of the box
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("ConduitCylinder1") = myGeometry

            End If
            'Anchor 2
            If DimB.Value > 0 Then
                ' Create cylinder For conduit
                translation = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
                ' This is the same local placement as cable port 1: (-DimK, -DimL, DimB / 2) =
                ' (-0.1016, -0.0889, 0.65405) with the Y = π/2 turn.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)

                trnsMtxShape = transformationmatrix * trnsMtxShape

                ' ConduitCylinder2 and ConduitCylinder3 pass DimJ / 2 = 0.0508, twice the size
                ' given to ConduitCylinder1. All three keep the length DimB.
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                'Rotate the cylinder so its axis aligns with the X axis of the box
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("ConduitCylinder2") = myGeometry

            End If
            'Anchor 3
            If DimB.Value > 0 Then
                ' Create cylinder For conduit
                translation = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
                ' This matches cable port 5's local placement, (-0.1016, 0.0889, 0.65405) with
                ' defaults, which mirrors ConduitCylinder2 across Y = 0.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)

                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                'Rotate the cylinder so its axis aligns with the X axis of the box
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("ConduitCylinder3") = myGeometry

            End If
            'Anchor 4
            If DimG.Value - DimM.Value > 0 Then
                ' Create cylinder
                translation = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.125)
                ' The four front cylinders share X = -DimM = -0.330962 and Y = DimL / 2 = 0.04445
                ' and differ only in Z. This first one sits at DimC * 0.125 = 0.169164.
                eulerangles = New Vector(0, Math.PI, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                ' The length is DimG - DimM = 0.050038 with defaults. The guard above tests this
                ' same value, so a length of zero or less never reaches CreateCylinder.
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("FrontCylinder1") = myGeometry

            End If
            'Anchor 5
            If DimG.Value - DimM.Value > 0 Then
                ' Create cylinder
                translation = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.2)
                ' Z = DimC * 0.2 = 0.2706624 here. The four cylinders step by DimC * 0.075 =
                ' 0.1014984.
                eulerangles = New Vector(0, Math.PI, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("FrontCylinder2") = myGeometry

            End If
            'Anchor 6
            If DimG.Value - DimM.Value > 0 Then
                ' Create cylinder 
                translation = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.275)
                ' Z = DimC * 0.275 = 0.3721608 here, the third step.
                eulerangles = New Vector(0, Math.PI, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder 
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("FrontCylinder3") = myGeometry

            End If
            'Anchor 7
            If DimG.Value - DimM.Value > 0 Then
                ' Create cylinder 
                translation = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.35)
                ' Z = DimC * 0.35 = 0.4736592 here, the last of the four positions.
                eulerangles = New Vector(0, Math.PI, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                'create cylinder 
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("FrontCylinder4") = myGeometry

            End If
            'Create Trapezoid on Bottom
            'Anchor 8
            ' Set inner side of trapezoid well outside of the box to avoid incorrect filleting
            translation = New Vector(-DimM.Value * 0.7, 0, 0)
            ' The offset -DimM * 0.7 = -0.2316734 is also where MidBox1 ends (-DimM * 0.5 - DimM *
            ' 0.2), so this trapezoid's placement lines up with the far face of the mid box.
            eulerangles = New Vector(0, Math.PI, 0)
            trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
            trnsMtxShape = transformationmatrix * trnsMtxShape

            symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' Arguments with defaults: 0.318262, 1.258062, 0.272796, 1.1322558, and a height
            ' of DimM * 0.3 = 0.0992886. With no guard, this shape is written even when DimM
            ' is 0.
            myGeometry = symbolGeomHelper.CreateTrapezoid(Me.OccurrenceConnection, DimE.Value * 0.7, (DimB.Value - (DimA.Value - DimB.Value)), DimE.Value * 0.6, (DimB.Value - (DimA.Value - DimB.Value)) * 0.9, DimM.Value * 0.3, True)
            ' The constant matrix holds a single 1 in each row and no translation, so it only
            ' permutes the trapezoid's axes. Both trapezoids use the same permutation.
            myGeometry.Transform(trnsMtxShape * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("FrontPrism1") = myGeometry

            'Create Trapezoid where switch goes
            'Anchor 9
            ' Set inner side of trapezoid well outside of the box to avoid incorrect filleting
            translation = New Vector(-DimM.Value * 0.5 + DimC.Value * 0.05 / 2, DimF.Value / 4 - (DimE.Value / 4) - (DimF.Value * 0.5), -DimB.Value * 0.5 + DimP.Value)
            ' With defaults this trapezoid is placed at X = -0.165481 + 0.0338328 = -0.1316482, Y
            ' = DimF / 4 - DimE / 4 - DimF / 2 = -0.244348 and Z = 0.104902. SwitchCylinder1 uses
            ' the same X and Z.
            eulerangles = New Vector(0, Math.PI, 0)
            trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
            trnsMtxShape = transformationmatrix * trnsMtxShape

            symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' With defaults the first and third sizes are (DimF - DimE) / 2 = 0.034036. The
            ' height is DimM * 0.5 + DimC * 0.025 = 0.1993138.
            myGeometry = symbolGeomHelper.CreateTrapezoid(Me.OccurrenceConnection, (DimF.Value / 2 - DimE.Value / 2), DimC.Value * 0.05 / 2, DimF.Value / 2 - DimE.Value / 2, DimC.Value * 0.05, DimM.Value * 0.5 + DimC.Value * 0.025, True)
            myGeometry.Transform(trnsMtxShape * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("FrontPrism2") = myGeometry
            'Anchor 10
            If DimM.Value * 0.2 > 0 Then
                'Create startophuiz
                translation = New Vector(-DimM.Value * 0.25 / 2 - DimM.Value * 0.5, DimF.Value * 0.5, (DimC.Value * 0.375))
                ' Z = -π/2 turns the local +X sweep toward -Y and the local Y axis toward +X. With
                ' defaults HingeBox1 centres on X = -DimM * 0.625 = -0.20685125 and runs from Y =
                ' 0.261366 down to 0.1951736. Its X extent of ±0.04137025 ends at -0.165481, where
                ' the back box ends.
                eulerangles = New Vector(0, 0, -Math.PI / 2)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myPointCol = New Collection(Of Position)
                ' Profile half-sizes are DimM * 0.125 = 0.04137025 and DimC * 0.075 =
                ' 0.1014984 with defaults. The sweep is DimM * 0.2 = 0.0661924.
                myPointCol.Add(New Position(0, -(DimM.Value * 0.25 / 2), -(DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.25 / 2), -(DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.25 / 2), (DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.25 / 2), (DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.25 / 2), -(DimC.Value * 0.15 / 2), False))

                ' The guard tests the same DimM * 0.2 that is used as the sweep length here, so a
                ' sweep of zero or less is never built.
                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimM.Value * 0.2, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("HingeBox1") = myGeometry

            End If
            'Anchor 11
            If DimM.Value * 0.2 > 0 Then
                'Create startophuiz
                translation = New Vector(-DimM.Value * 0.25 / 2 - DimM.Value * 0.5, DimF.Value * 0.5, -(DimC.Value * 0.375))
                ' HingeBox2 copies HingeBox1 with Z negated to -DimC * 0.375 = -0.507492, so any
                ' change to one must be made to the other as well.
                eulerangles = New Vector(0, 0, -Math.PI / 2)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimM.Value * 0.25 / 2), -(DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.25 / 2), -(DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.25 / 2), (DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.25 / 2), (DimC.Value * 0.15 / 2), False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.25 / 2), -(DimC.Value * 0.15 / 2), False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimM.Value * 0.2, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("HingeBox2") = myGeometry

            End If
            'Anchor 12
            If DimM.Value * 0.2 > 0 Then
                'Create middle mounting block
                translation = New Vector(-DimM.Value * 0.5, 0, 0)
                ' MidBox1 starts at X = -DimM / 2 = -0.165481, where the back box ends. Y = π
                ' sends its 0.0661924 sweep toward -X, so it ends at -0.2316734.
                eulerangles = New Vector(0, Math.PI, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape

                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myPointCol = New Collection(Of Position)
                ' The profile covers the full DimE by DimC face, 0.45466 by 1.353312 with
                ' defaults. Its size does not enter the guard above.
                myPointCol.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                myPointCol.Add(New Position(0, (DimE.Value / 2), -DimC.Value / 2, False))
                myPointCol.Add(New Position(0, (DimE.Value / 2), (DimC.Value / 2), False))
                myPointCol.Add(New Position(0, -DimE.Value / 2, (DimC.Value / 2), False))
                myPointCol.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimM.Value * 0.2, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("MidBox1") = myGeometry

            End If
            'Anchor 13
            If (DimF.Value - DimE.Value) / 2 + (DimE.Value * 0.1) > 0 Then
                ' Create cylinder for switchhandle
                translation = New Vector(-DimM.Value * 0.5 + DimC.Value * 0.05 / 2, -DimF.Value * 0.5, -DimB.Value * 0.5 + DimP.Value)
                ' Z = +π/2, the opposite sign from the hinge boxes.
                eulerangles = New Vector(0, 0, Math.PI / 2)
                ' Z = +π/2 maps local X to +Y and local Y to -X. The guard value, 0.027686 +
                ' 0.045466 = 0.073152 with defaults, is also the cylinder length, so a length of
                ' zero or less is never built.
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = transformationmatrix * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius DimC * 0.025 = 0.0338328, the same value as the X offset of the
                ' switch trapezoid.
                myGeometry = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimC.Value * 0.05 / 2, ((DimF.Value - DimE.Value) / 2 + (DimE.Value * 0.1)))
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("SwitchCylinder1") = myGeometry

            End If

            ' The bracket boxes are placed through four frames instead of the anchor-0 matrix.
            ' Mount2 adds -DimD on Y, Mount3 adds a Y = π rotation, and Mount4 adds both. The
            ' three boxes in each group are otherwise identical, so edit all four groups
            ' together.
            translation = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            eulerangles = New Vector(0, 0, 0)
            ' trnsMtxMount1 carries no rotation, only a shift of -DimM * 0.025 = -0.00827405 on X,
            ' which is half the boxes' thickness of DimM * 0.05.
            trnsMtxMount1 = GetTransformationMatrix(translation, eulerangles)
            'Anchor 14
            If DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0 Then
                ' Create Top Mounting Box 1
                translation = New Vector(0, DimD.Value * 0.5, (DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                ' Within the mount frame, the Y = π/2 turn maps the local +X sweep to -Z. Box 1
                ' therefore runs from Z = 0.629031 down to 0.629031 - 0.1536827 = 0.4753483 with
                ' defaults. The sweep is the guard value, 0.2037207 - 0.050038.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount1 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                ' Width is 3 * (DimA - DimB) = 0.150114 and thickness is DimM * 0.05 =
                ' 0.0165481 with defaults. With defaults the box spans Y 0.077343 to 0.227457.
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), (DimA.Value * 0.15 - (DimA.Value - DimB.Value)), True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount1Box1") = myGeometry

            End If
            'Anchor 15
            If DimA.Value * 0.15 > 0 Then
                ' Create Top Mounting Box 2
                translation = New Vector(0, (DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                ' Box 2 centres on Y = DimD / 2 + (DimA - DimB) = 0.202438 with width DimA - DimB,
                ' so it spans 0.177419 to 0.227457 and shares box 1's outer Y edge. It starts at Z
                ' = DimA / 2 = 0.679069, which is 0.050038 above box 1, and its 0.2037207 sweep
                ' ends at the same Z of 0.4753483.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount1 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount1Box2") = myGeometry

            End If
            'Anchor 16
            If DimA.Value * 0.15 > 0 Then
                ' Create Top Mounting Box 3
                translation = New Vector(0, (DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                ' Box 3 mirrors box 2 about box 1's centre. It sits at Y = DimD / 2 - (DimA -
                ' DimB) = 0.102362 and spans 0.077343 to 0.127381, with the same Z range as box 2.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount1 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount1Box3") = myGeometry

            End If
            ' -DimD on Y places this group 0.3048 below the Mount1 group with defaults.
            ' Everything else matches Mount1.
            translation = New Vector(-DimM.Value * 0.05 / 2, -DimD.Value, 0)
            eulerangles = New Vector(0, 0, 0)
            trnsMtxMount2 = GetTransformationMatrix(translation, eulerangles)

            'Anchor 17
            If DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0 Then
                ' Create Bottom Mounting Box 1
                translation = New Vector(0, DimD.Value * 0.5, (DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                ' Only the frame differs from the Mount1 group, so the box-local numbers worked
                ' out for Mount1 apply here unchanged.
                trnsMtxShape = trnsMtxMount2 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), (DimA.Value * 0.15 - (DimA.Value - DimB.Value)), True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount2Box1") = myGeometry

            End If
            'Anchor 18
            If DimA.Value * 0.15 > 0 Then
                ' Create Bottom Mounting Box 2
                translation = New Vector(0, (DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                ' After the -DimD shift, this box lands at Y = 0.202438 - 0.3048 = -0.102362 with
                ' defaults, which is the mirror of Mount1 box 3 across Y = 0.
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount2 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount2Box2") = myGeometry

            End If
            'Anchor 19
            If DimA.Value * 0.15 > 0 Then
                ' Create Bottom Mounting Box 3
                translation = New Vector(0, (DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount2 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount2Box3") = myGeometry

            End If
            ' This is the Mount1 frame with a Y = π rotation added, which negates X and Z of
            ' the rotation it carries.
            translation = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            eulerangles = New Vector(0, Math.PI, 0)
            trnsMtxMount3 = GetTransformationMatrix(translation, eulerangles)

            'Anchor 20
            If DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0 Then
                ' Create Top Mounting Box 2-1
                translation = New Vector(0, DimD.Value * 0.5, (DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                ' The box-local translations, turns and profiles are copied from Mount1. Only this
                ' frame, with its Y = π turn, changes where the group lands.
                trnsMtxShape = trnsMtxMount3 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), (DimA.Value * 0.15 - (DimA.Value - DimB.Value)), True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount3Box1") = myGeometry

            End If
            'Anchor 21
            If DimA.Value * 0.15 > 0 Then
                ' Create Top Mounting Box 2-2
                translation = New Vector(0, (DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount3 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount3Box2") = myGeometry

            End If
            'Anchor 22
            If DimA.Value * 0.15 > 0 Then
                ' Create Top Mounting Box 2-3
                translation = New Vector(0, (DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount3 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount3Box3") = myGeometry

            End If
            ' This is the Mount3 frame shifted by -DimD on Y.
            translation = New Vector(-DimM.Value * 0.05 / 2, -DimD.Value, 0)
            eulerangles = New Vector(0, Math.PI, 0)
            trnsMtxMount4 = GetTransformationMatrix(translation, eulerangles)

            'Anchor 23
            If DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0 Then
                ' Create Bottom Mounting Box 2-1
                translation = New Vector(0, DimD.Value * 0.5, (DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount4 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))
                myPointCol.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.05) / 2), False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), (DimA.Value * 0.15 - (DimA.Value - DimB.Value)), True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount4Box1") = myGeometry

            End If
            'Anchor 24
            If DimA.Value * 0.15 > 0 Then
                ' Create Bottom Mounting Box 2-2
                translation = New Vector(0, (DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount4 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount4Box2") = myGeometry

            End If
            'Anchor 25
            If DimA.Value * 0.15 > 0 Then
                ' Create Bottom Mounting Box 2-3
                translation = New Vector(0, (DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5), (DimA.Value * 0.5))
                eulerangles = New Vector(0, Math.PI / 2, 0)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxMount4 * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                myPointCol.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimA.Value * 0.15, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("Mount4Box3") = myGeometry

            End If
            ' The translation and angles are the same as trnsMtxMount1, but the side boxes get
            ' a frame of their own.
            translation = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            eulerangles = New Vector(0, 0, 0)
            trnsMtxSideMount = GetTransformationMatrix(translation, eulerangles)

            'Anchor 26
            If DimE.Value * 0.2 > 0 Then
                ' Create side Mounting Box 01
                translation = New Vector(0, -(DimF.Value - DimO.Value) / 2 - DimO.Value / 2, -DimB.Value * 0.5 + DimN.Value)
                ' Before the side frame's shift, SideMountBox1 sits at Y = -DimF / 2 = -0.261366
                ' and Z = 0.40005. The Z = +π/2 turn sends its local +X sweep of 0.090932 toward
                ' +Y, so it ends at -0.170434.
                eulerangles = New Vector(0, 0, Math.PI / 2)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxSideMount * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                ' Profile half-sizes are DimM * 0.025 = 0.00827405 and DimC * 0.05 =
                ' 0.0676656. The sweep is DimE * 0.2 = 0.090932.
                myPointCol.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))

                ' The guard DimE * 0.2 > 0 tests this same sweep length.
                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimE.Value * 0.2, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("SideMountBox1") = myGeometry

            End If
            'Anchor 27
            If DimE.Value * 0.2 > 0 Then
                ' Create side Mounting Box 02
                translation = New Vector(0, (DimF.Value - DimO.Value) / 2 + DimO.Value / 2, -DimB.Value * 0.5 + DimN.Value)
                ' SideMountBox2 mirrors box 1. It sits at Y = +0.261366 and Z = -π/2 turns its
                ' sweep toward -Y, so each side box reaches 0.090932 inward from its own ±DimF /
                ' 2.
                eulerangles = New Vector(0, 0, -Math.PI / 2)
                trnsMtxShape = GetTransformationMatrix(translation, eulerangles)
                trnsMtxShape = trnsMtxSideMount * trnsMtxShape
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                myPointCol = New Collection(Of Position)
                myPointCol.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, (DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                myPointCol.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))

                myGeometry = New Projection3d(CType(New LineString3d(myPointCol), ICurve), (New Vector(1, 0, 0)), DimE.Value * 0.2, True)
                myGeometry.Transform(trnsMtxShape)
                SimplePhysical.Outputs("SideMountBox2") = myGeometry

            End If
        Catch ex As Exception
            ' Rethrows the same exception with its stack; nothing is handled or logged here.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Binds _equipment, then for the datum and each cable port in turn chooses between creating,
    ''' re-evaluating or leaving the output alone, and ends with EvaluateWeightCG.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()


        Try
            ' This must be set before any port code runs, because CreateCablePortN and
            ' EvaluateCablePortN read _equipment.Part and _equipment.Matrix.
            _equipment = CType(Me.Occurrence, Equipment)

            'Points
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' An empty Output means the object has never been made, so it is created. An
                ' existing output is re-evaluated only while the user has not taken control of its
                ' behaviour; a user-controlled output is left as the user set it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed only while the output is user-controlled.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' Each cable port follows the datum's three-way rule on its own. A port the user
            ' deleted is never recreated, and the others are kept in step with the current
            ' dimensions.
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf IsBehaviorControlledByUser(CablePort2.Output) = False Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            If CablePort3.HasBeenDeletedByUser = False Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf IsBehaviorControlledByUser(CablePort3.Output) = False Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If
            If CablePort4.HasBeenDeletedByUser = False Then
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                ElseIf IsBehaviorControlledByUser(CablePort4.Output) = False Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If
            If CablePort5.HasBeenDeletedByUser = False Then
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                ElseIf IsBehaviorControlledByUser(CablePort5.Output) = False Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If
            If CablePort6.HasBeenDeletedByUser = False Then
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                ElseIf IsBehaviorControlledByUser(CablePort6.Output) = False Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If


            'To check the state of the WeightCG , if it is controlled by user then don't evaluate
            ' If only the graphic part is changed. This Method will be called.
            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            ' Any failure ends the pass. The remaining ports and EvaluateWeightCG are skipped for
            ' this evaluation, and the exception reaches the caller with its stack.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds cable port 1 for _equipment from the PartNumber of its part, so _equipment must
    ''' already be set. EvaluateAssembly stores the returned object in CablePort1.Output.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim CablePort1 As CablePort
        ' Port index 1. Each of the six ports uses the index matching its number.
        CablePort1 = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' The local CablePort1 hides the field of the same name, so Me. is needed to reach the
        ' AssemblyOutput.
        CablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim output As BusinessObject = CablePort1
        ' Creation runs the same evaluation as later updates, so the first placement matches
        ' every re-evaluation.
        EvaluateCablePort1(output)
        Return output
    End Function

    ''' <summary>
    ''' Sets the placement type, Location and NormalVector of port 1 from the current dimensions. It
    ''' runs both on creation and on later evaluations, so a change here also applies to ports that
    ''' already exist.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal BusinessObject As BusinessObject)
        'Cast from BusinessObject to Cable Port
        Dim CablePort1 As CablePort
        ' CType raises InvalidCastException if the stored output is not a CablePort.
        CablePort1 = CType(BusinessObject, CablePort)

        'Port Type
        CablePort1.PortConstraint.PortPlacementType =
        CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        Dim translation1 As Vector
        Dim eulerangles1 As Vector
        Dim transformationMatrix1 As Matrix4X4
        'Anchor 1
        translation1 = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
        ' With defaults and an equipment matrix that adds neither rotation nor translation, port 1
        ' is at (-0.1016, -0.0889, 0.65405) and its normal is the turned X axis, (0, 0, -1).
        eulerangles1 = New Vector(0, Math.PI / 2, 0)
        ' Unlike the body shapes, the port matrix is pre-multiplied by the equipment's own
        ' matrix. Location and NormalVector therefore follow the equipment when it moves or
        ' turns.
        transformationMatrix1 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation1, eulerangles1), Matrix4X4)
        'Point Location
        CType(CablePort1, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = transformationMatrix1.Origin
        ' The normal is the X axis of the matrix after the Y = π/2 turn and the equipment
        ' orientation, not the equipment's raw X direction.
        CType(CablePort1, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = transformationMatrix1.XAxis
    End Sub
    Private Function CreateCablePort2() As BusinessObject
        Dim CablePort2 As CablePort
        ' Index 2 matches the CablePort2 output and EvaluateCablePort2.
        CablePort2 = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        CablePort2.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim output As BusinessObject = CablePort2
        EvaluateCablePort2(output)
        Return output
    End Function

    Private Sub EvaluateCablePort2(ByVal BusinessObject As BusinessObject)
        'Anchor 2
        'Cast from BusinessObject to Cable Port
        Dim CablePort2 As CablePort
        CablePort2 = CType(BusinessObject, CablePort)

        'Port Type
        CablePort2.PortConstraint.PortPlacementType =
        CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        Dim translation2 As Vector
        Dim eulerangles2 As Vector
        Dim transformationMatrix2 As Matrix4X4
        ' Same X and Y as port 1 but at Z = -DimB / 2, so ports 1 and 2 sit at opposite ends
        ' of the DimB span.
        translation2 = New Vector(-DimK.Value, -DimL.Value, -DimB.Value * 0.5)
        eulerangles2 = New Vector(0, Math.PI / 2, 0)
        ' Port 2 shares the Y = π/2 turn, so its normal also points along local -Z even though it
        ' sits at the -Z end of the span.
        transformationMatrix2 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation2, eulerangles2), Matrix4X4)
        'Point Location
        CType(CablePort2, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = transformationMatrix2.Origin
        CType(CablePort2, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = transformationMatrix2.XAxis
    End Sub
    Private Function CreateCablePort3() As BusinessObject
        Dim CablePort3 As CablePort
        CablePort3 = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        CablePort3.PortConstraint.ReferenceGeometry = Me.CablePort3.Output
        Dim output As BusinessObject = CablePort3
        EvaluateCablePort3(output)
        Return output
    End Function

    Private Sub EvaluateCablePort3(ByVal BusinessObject As BusinessObject)
        'Cast from BusinessObject to Cable Port
        Dim CablePort3 As CablePort
        CablePort3 = CType(BusinessObject, CablePort)

        'Port Type
        CablePort3.PortConstraint.PortPlacementType =
        CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        Dim translation3 As Vector
        Dim eulerangles3 As Vector
        Dim transformationMatrix3 As Matrix4X4
        'Anchor 3
        translation3 = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
        ' Port 3 sits at X = -DimK + DimV = -0.067564 and Y = 0, the same local placement as
        ' ConduitCylinder1.
        eulerangles3 = New Vector(0, Math.PI / 2, 0)
        transformationMatrix3 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation3, eulerangles3), Matrix4X4)
        'Point Location
        CType(CablePort3, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = transformationMatrix3.Origin
        CType(CablePort3, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = transformationMatrix3.XAxis
    End Sub
    Private Function CreateCablePort4() As BusinessObject
        Dim CablePort4 As CablePort
        CablePort4 = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        CablePort4.PortConstraint.ReferenceGeometry = Me.CablePort4.Output
        Dim output As BusinessObject = CablePort4
        EvaluateCablePort4(output)
        Return output
    End Function

    Private Sub EvaluateCablePort4(ByVal BusinessObject As BusinessObject)
        'Cast from BusinessObject to Cable Port
        Dim CablePort4 As CablePort
        CablePort4 = CType(BusinessObject, CablePort)

        'Port Type
        CablePort4.PortConstraint.PortPlacementType =
        CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        Dim translation4 As Vector
        Dim eulerangles4 As Vector
        Dim transformationMatrix4 As Matrix4X4
        'Anchor 4
        translation4 = New Vector(-DimK.Value + DimV.Value, 0, -DimB.Value * 0.5)
        ' Port 4 is port 3 moved to Z = -0.65405, so the two lie DimB apart along the
        ' ConduitCylinder1 line.
        eulerangles4 = New Vector(0, Math.PI / 2, 0)
        transformationMatrix4 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation4, eulerangles4), Matrix4X4)
        'Point Location
        CType(CablePort4, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = transformationMatrix4.Origin
        CType(CablePort4, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = transformationMatrix4.XAxis
    End Sub
    Private Function CreateCablePort5() As BusinessObject
        Dim CablePort5 As CablePort
        CablePort5 = New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        CablePort5.PortConstraint.ReferenceGeometry = Me.CablePort5.Output
        Dim output As BusinessObject = CablePort5
        EvaluateCablePort5(output)
        Return output
    End Function

    Private Sub EvaluateCablePort5(ByVal BusinessObject As BusinessObject)
        'Cast from BusinessObject to Cable Port
        Dim CablePort5 As CablePort
        CablePort5 = CType(BusinessObject, CablePort)

        'Port Type
        CablePort5.PortConstraint.PortPlacementType =
        CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        Dim translation5 As Vector
        Dim eulerangles5 As Vector
        Dim transformationMatrix5 As Matrix4X4
        'Anchor 5
        translation5 = New Vector(-DimK.Value, (DimL.Value), DimB.Value * 0.5)
        ' Port 5, at (-0.1016, 0.0889, 0.65405) with defaults, shares ConduitCylinder3's local
        ' placement. Port 6 below is its partner at -Z.
        eulerangles5 = New Vector(0, Math.PI / 2, 0)
        transformationMatrix5 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation5, eulerangles5), Matrix4X4)
        'Point Location
        CType(CablePort5, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = transformationMatrix5.Origin
        CType(CablePort5, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = transformationMatrix5.XAxis
    End Sub
    Private Function CreateCablePort6() As BusinessObject
        Dim CablePort6 As CablePort
        CablePort6 = New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        CablePort6.PortConstraint.ReferenceGeometry = Me.CablePort6.Output
        Dim output As BusinessObject = CablePort6
        EvaluateCablePort6(output)
        Return output
    End Function

    Private Sub EvaluateCablePort6(ByVal BusinessObject As BusinessObject)
        'Cast from BusinessObject to Cable Port
        Dim CablePort6 As CablePort
        CablePort6 = CType(BusinessObject, CablePort)

        'Port Type
        CablePort6.PortConstraint.PortPlacementType =
        CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        Dim translation6 As Vector
        Dim eulerangles6 As Vector
        Dim transformationMatrix6 As Matrix4X4
        'Anchor 6
        translation6 = New Vector(-DimK.Value, (DimL.Value), -DimB.Value * 0.5)
        ' Port 6 sits at (-0.1016, 0.0889, -0.65405). The pairs 1-2, 3-4 and 5-6 differ only in
        ' the sign of Z.
        eulerangles6 = New Vector(0, Math.PI / 2, 0)
        transformationMatrix6 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation6, eulerangles6), Matrix4X4)
        'Point Location
        CType(CablePort6, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = transformationMatrix6.Origin
        CType(CablePort6, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = transformationMatrix6.XAxis
    End Sub


    ''' <summary>
    ''' Creates the datum at the origin through CreateDatumShape and then runs EvaluateDatumPoint1,
    ''' so a new datum is placed by the same rule as later updates.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim DatumPoint1 As GenericShape
        Dim position1 As Position
        position1 = New Position(0, 0, 0)

        ' The name string matches the AssemblyOutput declared for DatumPoint1. The aspect and axis
        ' arguments are numeric enum casts.
        DatumPoint1 = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), position1, False)
        Dim output As BusinessObject = DatumPoint1
        EvaluateDatumPoint1(output)
        Return output
    End Function

    ''' <summary>
    ''' Casts the stored output to GenericShape and places it at the origin relative to the parent.
    ''' The cast fails if the output is of another type.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal BusinessObject As BusinessObject)
        '## Insert Code: Construct Datum Point 1
        'Cast from BusinessObject to GenericShape
        Dim datumShape As GenericShape
        datumShape = CType(BusinessObject, GenericShape)
        Dim position1 As Position
        position1 = New Position(0, 0, 0)
        ' This resets the datum to the origin on every evaluation. EvaluateAssembly skips the
        ' call once the user controls the datum, so a user move survives only then.
        Me.SetChildPositonRelativeToParent(datumShape, position1)
        '## End Insert
    End Sub
    ''' <summary>
    ''' Math.Atan returns radians between -π/2 and π/2; for example, ArcTan(1) = 0.7853982, which is
    ''' π/4.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG.EvaluateWeightCG. EvaluateAssembly calls it last, passing
    ''' Me.Occurrence, after the datum and the ports have been handled.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub
    ''' <summary>
    ''' A plain field copy of a PipePortDef. The constructor fills all 29 fields from it, and
    ''' FlangeProjection and SeatingDepth depend on TerminationClass.
    ''' </summary>
    Private Class PipingPort
        ''' <summary>
        ''' Fields typed Long hold the integer codes read from PipePortDef unchanged; nothing in
        ''' this class maps them to meanings.
        ''' </summary>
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
        ''' Copies a PipePortDef's values into plain fields.
        ''' </summary>
        Public Sub New(pipePortDef As PipePortDef)
            ' Each pipePortDef member is read directly, so a Nothing argument raises
            ' NullReferenceException on this first line.
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5 and
            ' are 0 otherwise. FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth
            ' are always copied in full.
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
            ' NPD is split into its size and its unit string.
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
            ' The branch above reads pipePortDef.TerminationClass and not this field, so moving
            ' this line does not change FlangeProjection or SeatingDepth.
            TerminationClass = pipePortDef.TerminationClass
            TerminationSubClass = pipePortDef.TerminationSubClass
            WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub
    End Class
End Class
