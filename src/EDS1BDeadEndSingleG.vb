' Builds a parametric equipment symbol from thirteen numeric inputs. ConstructOutputs adds solids
' to the physical aspect: an enclosure box, a hub cylinder, two bolts, two mount plates, a
' two-layer surface cover and a plunger cylinder. EvaluateAssembly then creates or refreshes a
' datum point and one cable port. Every solid is drawn at the local origin and then moved by a
' matrix from GetTransformationMatrix, which turns a translation and three Euler angles into a 4x4
' transform. The shared _equipment field is set at the start of EvaluateAssembly and must hold the
' occurrence before the cable port helpers run, because they read its part number and placement
' matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Each solid in ConstructOutputs is added only when its own size test is positive. The set of
''' outputs can therefore differ from one input set to another, which the VariableOutputs attribute
''' allows.
''' </summary>
<CacheOption(CacheOptionType.Cached), _
    VariableOutputs(), _
    SymbolVersion("1.0.0.0")> _
Public Class EDS1BDeadEndSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    'create a variable of 'Equipment' type 
    Dim _equipment As Equipment

#Region "Definitions"

    'define input catalog parts
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    'define inputs
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    ''' <summary>
    ''' With the defaults, the two bolts sit at (0, ±0.0333375, ±0.0746125). The vertical distance
    ''' is halved in ConstructOutputs, so DimBoltV is the full spacing between the bolts.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    ''' <summary>
    ''' The enclosure box is DimInDep deep and is pushed back by the difference DimDep − DimInDep,
    ''' which is 0.009525 with the defaults. Its far face therefore lands at −DimDep.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    ''' <summary>
    ''' ConstructOutputs splits DimSThk into 0.25 for each cover leg and 0.5 for the plunger, so the
    ''' three pieces together span exactly DimSThk.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble


    'define outputs
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.ReadOnly)> Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Users may edit the cable port's orientation properties, while the datum point's shape
    ''' properties stay read-only.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadAndWrite)> Public CablePort1 As AssemblyOutput

    'Physical Aspect
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

#End Region
    ''' <summary>
    ''' The rotation is built through a unit quaternion instead of three separate axis matrices.
    ''' Because there is no As clause, the function returns Object, and the cable port code casts
    ''' the result back with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim q0 As Double
        Dim qx As Double
        Dim qy As Double
        Dim qz As Double

        ' Calculate sines and cosines for the angles
        Dim siy As Double = Math.Sin(eulerAngles.Y / 2)
        Dim coy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim siz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim coz As Double = Math.Cos(eulerAngles.Z / 2)
        Dim six As Double = Math.Sin(eulerAngles.X / 2)
        Dim cox As Double = Math.Cos(eulerAngles.X / 2)

        ' To avoid duplicate calculation, calculate simplifications of the formulas
        Dim coycoz As Double = coy * coz
        Dim siysiz As Double = siy * siz

        ' Use the above to calcuate the quaternions
        qx = six * coycoz - cox * siysiz
        qy = cox * siy * coz + six * coy * siz
        qz = cox * coy * siz - six * siy * coz
        q0 = cox * coycoz + six * siysiz

        ' Build the matrix
        Dim transMatrix As New Matrix4X4()
        ' Indices 0–2, 4–6 and 8–10 hold the 3x3 rotation, 3, 7 and 11 stay 0, 12–14 hold the
        ' translation, and 15 is 1. The translation therefore applies after the rotation. For the
        ' (0, π, 0) example the diagonal comes out as −1, 1, −1 with every off-diagonal term 0,
        ' which flips X and Z and keeps Y.
        transMatrix.SetIndexValue(0, q0 * q0 + qx * qx - qy * qy - qz * qz)
        transMatrix.SetIndexValue(1, 2 * qx * qy + 2 * q0 * qz)
        transMatrix.SetIndexValue(2, 2 * qx * qz - 2 * q0 * qy)
        transMatrix.SetIndexValue(3, 0)
        transMatrix.SetIndexValue(4, 2 * qx * qy - 2 * q0 * qz)
        transMatrix.SetIndexValue(5, q0 * q0 - qx * qx + qy * qy - qz * qz)
        transMatrix.SetIndexValue(6, 2 * qy * qz + 2 * q0 * qx)
        transMatrix.SetIndexValue(7, 0)
        transMatrix.SetIndexValue(8, 2 * qx * qz + 2 * q0 * qy)
        transMatrix.SetIndexValue(9, 2 * qy * qz - 2 * q0 * qx)
        transMatrix.SetIndexValue(10, q0 * q0 - qx * qx - qy * qy + qz * qz)
        transMatrix.SetIndexValue(11, 0)
        transMatrix.SetIndexValue(12, translation.X)
        transMatrix.SetIndexValue(13, translation.Y)
        transMatrix.SetIndexValue(14, translation.Z)
        transMatrix.SetIndexValue(15, 1)
        Return transMatrix
    End Function
    ''' <summary>
    ''' Each solid follows the same sequence: build a translation and rotation, get the matrix,
    ''' reset the helper's active matrix, draw the shape around the origin, transform it, and store
    ''' it under a unique output name in the physical aspect. The size tests all compare a product
    ''' or sum of inputs with zero, so a zero or negative dimension only drops that one solid.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim oSymbolGeomHlpr As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim tranVector As Vector
            Dim rotVector As Vector

            Dim curveObject As BusinessObject
            Dim tempGeom3d As Geometry3d

            Dim tempMatrix4X4 As New Matrix4X4
            Dim subMatrix4X4 As New Matrix4X4

            'surface cover Matrix variables
            Dim SCMatrix4X4 As New Matrix4X4

            '***********************************************************************
            'Body Length Orientations and Dimensions are defined as:
            '    (X,Y,Z) direction along (Length, Width, Height) respectively
            '***********************************************************************


            '*********************************
            ' Enclosure 
            '*********************************
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then

                ' The test above reduces to DimInDep > 0. The half turn about Y sends the box,
                ' extruded toward +X, to the negative X side, and the shift then moves it back by
                ' DimDep − DimInDep. With the defaults the box spans X from −0.0777875 to
                ' −0.009525.
                tranVector = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                rotVector = New Vector(0.0, (Math.PI), 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                ' The helper is given a fresh active matrix before each shape, so no placement
                ' carries over from the previous solid; the explicit Transform call does all the
                ' positioning.
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                ' Five points with the first repeated close the rectangle. It lies in the YZ plane
                ' at X = 0 and is DimWid wide by DimLen long, centered on the origin.
                Dim pLineProps As New Collection(Of Position)
                pLineProps.Add(New Position(0.0, -DimWid.Value / 2.0, -DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, DimWid.Value / 2.0, -DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, DimWid.Value / 2.0, DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -DimWid.Value / 2.0, DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -DimWid.Value / 2.0, -DimLen.Value / 2.0, False))

                ' The extrusion length DimDep − (DimDep − DimInDep) equals DimInDep, which is
                ' 0.0682625 with the defaults.
                tempGeom3d = New Projection3d(New LineString3d(pLineProps), New Vector(1.0, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("BodyBox1") = tempGeom3d
            End If
            '*********************************
            ' Adding Register/Bushing/Hub Cylinder
            '*********************************
            If DimLen.Value + DimHubH.Value > 0 Then
                ' The hub is moved DimHubDist (0.01905 by default) to −X and half the enclosure
                ' length to +Z, then given a quarter turn about Y.
                tranVector = New Vector(-DimHubDist.Value, 0.0, ((DimLen.Value) / 2.0))
                rotVector = New Vector(0.0, Math.PI / 2.0, 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                ' With the defaults, the radius is 0.0127 × 1.25 / 2 = 0.0079375 and the length is
                ' 0.12938125 + 0.0206375 = 0.15001875.
                tempGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, ((DimHubD.Value * 1.25) / 2.0), (DimLen.Value + DimHubH.Value))
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("HubCylinder1") = tempGeom3d

            End If

            '***************************************************
            'Create bolts
            '***************************************************
            tranVector = New Vector(0.0, 0.0, 0.0)
            ' Zero angles and zero translation give the identity matrix. Multiplying by
            ' subMatrix4X4 below therefore leaves each bolt and mount matrix unchanged.
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            If DimMThk.Value > 0 Then
                ' The two bolts are placed diagonally opposite each other, at (+DimBoltH,
                ' +DimBoltV/2) here and at (−DimBoltH, −DimBoltV/2) next. Both use the same half
                ' turn about Y.
                tranVector = New Vector(0.0, DimBoltH.Value, (DimBoltV.Value / 2.0))
                rotVector = New Vector(0.0, Math.PI, 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = subMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                ' Each bolt is a cylinder of radius DimBoltDia / 2 (0.004365625 by default) and
                ' length DimMThk, so it only appears when the mount thickness is positive.
                tempGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, ((DimBoltDia.Value / 2.0)), DimMThk.Value)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("Bolt1") = tempGeom3d

            End If

            If DimMThk.Value > 0 Then
                tranVector = New Vector(0.0, -DimBoltH.Value, (-DimBoltV.Value / 2.0))
                rotVector = New Vector(0.0, Math.PI, 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = subMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                tempGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, ((DimBoltDia.Value / 2.0)), DimMThk.Value)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("Bolt2") = tempGeom3d
            End If

            '*********************************
            ' Adding Rectangular Plane
            '*********************************
            If (DimHubH.Value * 1.25) > 0 Then
                'bottom plane
                tranVector = New Vector(-DimMThk.Value / 2.0, (-DimSW.Value / 8.0) + (DimSW.Value * 0.5), (DimLen.Value / 2.0) + DimHubH.Value)
                ' With the defaults, the plate moves to Y = −DimSW/8 + DimSW/2 = 0.0333375 and Z =
                ' DimLen/2 + DimHubH = 0.085328125, and moves back half the mount thickness in X.
                rotVector = New Vector(0.0, Math.PI / 2.0, 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = subMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim pLineProps As New Collection(Of Position)
                ' The profile is DimSW/4 wide (0.022225 by default) and DimMThk high, centered on
                ' the origin. It is extruded DimHubH × 1.25, which is 0.025796875 by default.
                pLineProps.Add(New Position(0.0, -(DimSW.Value / 4.0) / 2.0, -DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, (DimSW.Value / 4.0) / 2.0, -DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, (DimSW.Value / 4.0) / 2.0, DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -(DimSW.Value / 4.0) / 2.0, DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -(DimSW.Value / 4.0) / 2.0, -DimMThk.Value / 2.0, False))

                tempGeom3d = New Projection3d(New LineString3d(pLineProps), New Vector(1.0, 0, 0), DimHubH.Value * 1.25, True)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("MountBox1") = tempGeom3d
            End If

            If (DimHubH.Value * 1.25) > 0 Then
                'top plane
                tranVector = New Vector(-DimMThk.Value / 2.0, -DimSW.Value / 4.0 + ((DimHubD.Value * 1.25) / 4.0), (-DimLen.Value / 2.0) - DimHubH.Value)
                ' This plate mirrors the bottom one to Z = −(DimLen/2 + DimHubH), which is
                ' −0.085328125 by default and matches the cable port's Z. Its Y shift is −DimSW/4
                ' + DimHubD × 1.25 / 4 = −0.01825625, and it turns the opposite way about Y.
                rotVector = New Vector(0.0, -Math.PI / 2.0, 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = subMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim pLineProps As New Collection(Of Position)
                ' The half-width is (DimSW/2 + DimHubD × 1.25 / 2) / 2, so the plate is 0.0523875
                ' wide with the defaults.
                pLineProps.Add(New Position(0.0, -((DimSW.Value / 2.0) + ((DimHubD.Value * 1.25) / 2.0)) / 2.0, -DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, ((DimSW.Value / 2.0) + ((DimHubD.Value * 1.25) / 2.0)) / 2.0, -DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, ((DimSW.Value / 2.0) + ((DimHubD.Value * 1.25) / 2.0)) / 2.0, DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -((DimSW.Value / 2.0) + ((DimHubD.Value * 1.25) / 2.0)) / 2.0, DimMThk.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -((DimSW.Value / 2.0) + ((DimHubD.Value * 1.25) / 2.0)) / 2.0, -DimMThk.Value / 2.0, False))

                tempGeom3d = New Projection3d(New LineString3d(pLineProps), New Vector(1.0, 0, 0), DimHubH.Value * 1.25, True)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("MountBox2") = tempGeom3d
            End If

            '##################################
            '###### Surface Cover w/ Plunger
            '##################################
            ' Surface Cover Leg 1 extended
            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            ' The cover matrix is the identity built from zero angles, so the products below keep
            ' each cover matrix as computed.
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            If DimSThk.Value * 0.25 > 0 Then
                ' After the half turn about Y, this leg spans X from −DimDep − 0.25·DimSThk to
                ' −DimDep. It sits directly against the enclosure's far face and covers the full
                ' DimSW by DimLen footprint.
                tranVector = New Vector(-DimDep.Value, 0.0, 0.0)
                rotVector = New Vector(0.0, (Math.PI), 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = SCMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim pLineProps As New Collection(Of Position)
                pLineProps.Add(New Position(0.0, -DimSW.Value / 2.0, -DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, DimSW.Value / 2.0, -DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, DimSW.Value / 2.0, DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -DimSW.Value / 2.0, DimLen.Value / 2.0, False))
                pLineProps.Add(New Position(0.0, -DimSW.Value / 2.0, -DimLen.Value / 2.0, False))
                tempGeom3d = New Projection3d(New LineString3d(pLineProps), New Vector(1.0, 0, 0), DimSThk.Value * 0.25, True)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("SurfaceCoverBox1") = tempGeom3d
            End If

            If DimSThk.Value * 0.25 > 0 Then
                ' Surface Cover Leg 2
                tranVector = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0.0, 0.0)
                ' The extra shift of a quarter DimSThk stacks this leg right behind leg 1. With
                ' the defaults it spans X from −0.1126125 to −0.09525.
                rotVector = New Vector(0.0, (Math.PI), 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = SCMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                Dim pLineProps As New Collection(Of Position)
                ' This leg's profile is scaled to 70% of the cover width and enclosure length, so
                ' it steps in from leg 1 on every side.
                pLineProps.Add(New Position(0.0, -(DimSW.Value * 0.7) / 2.0, -(DimLen.Value * 0.7) / 2.0, False))
                pLineProps.Add(New Position(0.0, (DimSW.Value * 0.7) / 2.0, -(DimLen.Value * 0.7) / 2.0, False))
                pLineProps.Add(New Position(0.0, (DimSW.Value * 0.7) / 2.0, (DimLen.Value * 0.7) / 2.0, False))
                pLineProps.Add(New Position(0.0, -(DimSW.Value * 0.7) / 2.0, (DimLen.Value * 0.7) / 2.0, False))
                pLineProps.Add(New Position(0.0, -(DimSW.Value * 0.7) / 2.0, -(DimLen.Value * 0.7) / 2.0, False))
                tempGeom3d = New Projection3d(New LineString3d(pLineProps), New Vector(1.0, 0, 0), DimSThk.Value * 0.25, True)
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("SurfaceCoverBox2") = tempGeom3d
            End If
            '***********************************************************************
            'Surface Cover Cylinder Orientations and Dimensions are defined as:
            '    (X,Y,Z) direction along (Length, Width, Height) respectively
            '***********************************************************************

            '*********************************
            ' Adding Plunger/Contact Cylinder
            '*********************************
            If DimSThk.Value * 0.5 > 0 Then
                ' The plunger is shifted by DimDep plus half of DimSThk, which is −0.1126125 with
                ' the defaults. That is the back face of leg 2.
                tranVector = New Vector((-DimDep.Value) - (DimSThk.Value * 0.5), 0.0, 0.0)
                rotVector = New Vector(0.0, (Math.PI), 0.0)
                tempMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)
                tempMatrix4X4 = SCMatrix4X4 * tempMatrix4X4
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

                ' With the defaults, the radius is 20% of DimLen halved, 0.012938125, and the
                ' length is half DimSThk, 0.034925.
                tempGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, ((DimLen.Value * 0.2) / 2.0), (DimSThk.Value * 0.5))
                tempGeom3d.Transform(tempMatrix4X4)
                SimplePhysical.Outputs("SurfaceCylinder1") = tempGeom3d
            End If


            '###############################################################
            '################# Set Coordinate Systems
            '###############################################################

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            subMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

            tranVector = New Vector(0.0, 0.0, 0.0)
            rotVector = New Vector(0.0, 0.0, 0.0)
            SCMatrix4X4 = GetTransformationMatrix(tranVector, rotVector)

        Catch ex As System.Exception
            'If the symbol throws an exception during its construction phase, it will result
            'in a default equipment object being placed in the 3D model
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each output follows the same rule. It is skipped when the user deleted it, created when it
    ''' does not exist yet, and re-evaluated only when the user does not control its behavior.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must run first, because CreateCablePort1 and EvaluateCablePort1 read
            ' _equipment.Part and _equipment.Matrix. The cast throws if the occurrence is not
            ' Equipment, and the Catch block rethrows.
            _equipment = CType(Occurrence, Equipment)

            If Not DatumPoint1.HasBeenDeletedByUser Then
                'Create Datum Point1 Shape object if one does not already exist
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    'Evaluate the DatumPoint Shape object
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output can be deleted on its own only while the user controls its behavior.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                'Create CablePort1 Nozzle object if one does not already exist
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    ' Evaluate the nozzle
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As System.Exception
            'If the symbol throws an exception during its construction phase, it will result
            'in a default equipment object being placed in the model
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' The port is numbered 1 on the equipment's part number. Its location is set right away, so a
    ''' newly created port is already placed when EvaluateAssembly stores it.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        'Create a distribution port occurrence
        Dim CablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        'Attach this nozzle to ReferenceGeometry 
        CablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        ' Assigning to the function name sets the return value, which is then passed on to be
        ' positioned.
        CreateCablePort1 = CablePort1

        ' Set the Location of CablePort1
        EvaluateCablePort1(CreateCablePort1)

    End Function

    ''' <summary>
    ''' Recomputes the port's location and direction from the current inputs and the equipment
    ''' placement. It runs both on creation and on later re-evaluation, so a change in the inputs
    ''' moves the port.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        'Create a port from input business object
        Dim CablePort1 As CablePort = CType(businessObject, CablePort)

        'Specify the placement methods for the Port occurrences
        CablePort1.PortConstraint.PortPlacementType = PortPlacementType.OnReferenceGeometry
        'Create transformation matrix for the location of CablePort1
        Dim tranVector = New Vector(-DimHubDist.Value, 0.0, ((-DimLen.Value - 2 * DimHubH.Value) / 2))
        ' The Z offset (−DimLen − 2·DimHubH) / 2 equals −(DimLen/2 + DimHubH), which is
        ' −0.085328125 with the defaults. The X offset −DimHubDist matches the hub cylinder.
        Dim rotVector = New Vector(0.0, Math.PI / 2.0, 0.0)
        ' The equipment's matrix is applied on the left of the local transform, which turns the
        ' local port placement into model coordinates.
        Dim tranMatrix As Matrix4X4 = Me._equipment.Matrix * CType(Me.GetTransformationMatrix(tranVector, rotVector), Matrix4X4)

        ' The location is the translation part of the combined matrix, and the port direction is
        ' taken from that matrix's X axis.
        CablePort1.Location = tranMatrix.Origin
        CablePort1.NormalVector = tranMatrix.XAxis

    End Sub

    ''' <summary>
    ''' The datum shape is created at the local origin, pointing along +Z, in the reference geometry
    ''' aspect.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        'Create a datum point Shape object
        CreateDatumPoint1 = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.ZPlus, New Position(0.0, 0.0, 0.0), False)

        ' Set the Location of Datum Point1
        EvaluateDatumPoint1(CreateDatumPoint1)

    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        'Create a DatumPoint1 Shape object from the input business object
        Dim DatumPoint1 As GenericShape = CType(businessObject, GenericShape)

        ' The datum point is kept at the parent's origin, so re-evaluating it puts it back there
        ' whatever the inputs.
        Dim location As New Position(0.0, 0.0, 0.0)
        SetChildPositonRelativeToParent(DatumPoint1, location)
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's end, flange, liner, schedule and rating values. NPD is
    ''' split into its size and its unit text.
    ''' </summary>
    Private Class PipingPort

        Public EndPractice As Int64
        Public EndPreparation As Int64
        Public EndStandard As Int64
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Int64
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        Public NPD As Double
        Public NPDUnitType As String
        Public PipingInsideDiameter As Double
        Public PipingOutsideDiameter As Double
        Public PipingPointBasis As Int64
        Public PortIndex As Int64
        Public PressureRating As Int64
        Public RaisedFaceOrSocketDiameter As Double
        Public RatingPractice As Int64
        Public ReinforcedWallThickness As Double
        Public SchedulePractice As Int64
        Public ScheduleThickness As Int64
        Public SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Int64
        Public TerminationSubClass As Int64
        Public WallThicknessOrGrooveSetback As Double

        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' The flange projection and seating depth are copied only for termination class 5 and
            ' are zero for every other class. The raw SeatingOrGrooveOrSocketDepth and
            ' FlangeProjectionOrSocketOffset values are still kept in their own fields.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0
                SeatingDepth = 0.0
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
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

End Class
