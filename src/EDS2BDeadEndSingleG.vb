' Builds a parametric enclosure symbol with one cable port. ConstructOutputs turns the catalog
' dimensions into solids in the Physical aspect: boxes made by projecting closed rectangles, and
' cylinders from the geometry helper. Each solid is drawn about the origin and then moved by a
' matrix that GetTransformationMatrix builds from a translation and three Euler angles.
' EvaluateAssembly then creates or refreshes a datum point at the local origin and a cable port.
' The port's location and direction come from the same dimensions, combined with the equipment's
' own matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Each solid below is added only when its size is positive, so the set of named outputs can differ
''' from one occurrence to the next.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs, SymbolVersion("1.0.0.0")> _
Public Class EDS2BDeadEndSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
#Region "Private variables"
    ''' <summary>
    ''' Set at the start of EvaluateAssembly and read by CreateCablePort1 and EvaluateCablePort1, so
    ''' those two depend on that assignment coming first.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Input definitions"
    ''' <summary>
    ''' Inputs are numbered in declaration order; for each InputDouble the last attribute argument
    ''' is the default, and the methods read the current value through .Value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Used as a diameter: the bolt cylinders get half this value as their radius.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> _
    Public DimBoltDia As InputDouble

    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> _
    Public DimBoltH As InputDouble

    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> _
    Public DimBoltV As InputDouble

    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> _
    Public DimDep As InputDouble

    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> _
    Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> _
    Public DimHubDist As InputDouble

    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> _
    Public DimHubH As InputDouble

    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> _
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> _
    Public DimLen As InputDouble

    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> _
    Public DimMThk As InputDouble

    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> _
    Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> _
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> _
    Public DimWid As InputDouble
#End Region

#Region "Output definitions"
    ''' <summary>
    ''' Assembly outputs are not drawn in ConstructOutputs; EvaluateAssembly creates them on first
    ''' evaluation and reassigns them to these slots.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Locked)> _
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.IgnoredByAutomation)> _
    Public CablePort1 As AssemblyOutput
#End Region

#Region "Aspect definitions"
    ''' <summary>
    ''' ConstructOutputs stores every solid into this aspect's Outputs by a fixed name such as
    ''' "BodyBox1" or "Bolt2".
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region

#Region "Helper method for V5 transformations"
    ''' <summary>
    ''' Builds a quaternion from the half-angle sines and cosines of the X, Y and Z angles, writes
    ''' its rotation into entries 0-10, and puts the translation in entries 12-14 with 15 set to 1.
    ''' Example with angles (0, π, 0): Y2=1, Y1=0, Z2=0, Z1=1, X2=0, X1=1 gives quaternion (0, 1, 0,
    ''' 0). Entries 0, 5 and 10 become -1, 1 and -1, and every other rotation entry is 0, a half
    ''' turn about Y. With all angles 0 the quaternion is (0, 0, 0, 1), and the rotation entries
    ''' form the identity.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim Y2 = Math.Sin(eulerAngles.Y / 2)
        Dim Y1 = Math.Cos(eulerAngles.Y / 2)
        Dim Z2 = Math.Sin(eulerAngles.Z / 2)
        Dim Z1 = Math.Cos(eulerAngles.Z / 2)
        Dim X2 = Math.Sin(eulerAngles.X / 2)
        Dim X1 = Math.Cos(eulerAngles.X / 2)

        Dim Y1Z1 = Y1 * Z1
        Dim Y2Z2 = Y2 * Z2

        ' transQuat_4 is the scalar part and transQuat_1..3 the vector part; the matrix entries
        ' below use that order.
        Dim transQuat_1 = X2 * Y1Z1 - X1 * Y2Z2
        Dim transQuat_2 = X1 * Y2 * Z1 + X2 * Y1 * Z2
        Dim transQuat_3 = X1 * Y1 * Z2 - X2 * Y2 * Z1
        Dim transQuat_4 = X1 * Y1Z1 + X2 * Y2Z2

        Dim transMat As New Matrix4X4()

        transMat.SetIndexValue(0, transQuat_4 * transQuat_4 + transQuat_1 * transQuat_1 - transQuat_2 * transQuat_2 - transQuat_3 * transQuat_3)
        transMat.SetIndexValue(1, 2 * transQuat_1 * transQuat_2 + 2 * transQuat_4 * transQuat_3)
        transMat.SetIndexValue(2, 2 * transQuat_1 * transQuat_3 - 2 * transQuat_4 * transQuat_2)
        transMat.SetIndexValue(3, 0)
        transMat.SetIndexValue(4, 2 * transQuat_1 * transQuat_2 - 2 * transQuat_4 * transQuat_3)
        transMat.SetIndexValue(5, transQuat_4 * transQuat_4 - transQuat_1 * transQuat_1 + transQuat_2 * transQuat_2 - transQuat_3 * transQuat_3)
        transMat.SetIndexValue(6, 2 * transQuat_2 * transQuat_3 + 2 * transQuat_4 * transQuat_1)
        transMat.SetIndexValue(7, 0)
        transMat.SetIndexValue(8, 2 * transQuat_1 * transQuat_3 + 2 * transQuat_4 * transQuat_2)
        transMat.SetIndexValue(9, 2 * transQuat_2 * transQuat_3 - 2 * transQuat_4 * transQuat_1)
        transMat.SetIndexValue(10, transQuat_4 * transQuat_4 - transQuat_1 * transQuat_1 - transQuat_2 * transQuat_2 + transQuat_3 * transQuat_3)
        transMat.SetIndexValue(11, 0)

        ' Translation sits in the last row, after the rotation entries, so each shape is turned
        ' about its own origin first and then moved.
        transMat.SetIndexValue(12, translation.X)
        transMat.SetIndexValue(13, translation.Y)
        transMat.SetIndexValue(14, translation.Z)
        transMat.SetIndexValue(15, 1)

        Return transMat
    End Function
#End Region

    ''' <summary>
    ''' Method holds code for construction of aspect outputs
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim symbolGeomHelper As SymbolGeometryHelper
        Dim vTrans As Vector
        Dim vAngles As Vector

        Dim catalogPort As ControlPoint
        Dim geomOut As Geometry3d
        Dim conFMadeBO As BusinessObject
        Dim posList As List(Of Position)
        Dim posCol As Collection(Of Position)
        Try
            ' Initialize variables
            symbolGeomHelper = New SymbolGeometryHelper
            ' The three matrices are replaced before use; transform and transform1 act as a shared
            ' outer placement that the bolt, mount and cover shapes multiply into their own
            ' matrix.
            Dim oTrans As New Matrix4X4
            Dim transform As New Matrix4X4
            Dim transform1 As New Matrix4X4

            'Construct symbol physical aspect

            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                'BoxItem1
                vTrans = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)
                ' Resets the helper's active matrix before every shape, so no placement from an
                ' earlier shape carries over; position comes only from geomOut.Transform.
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                posCol = New Collection(Of Position)()
                ' The fifth point repeats the first so the line string closes and the projection
                ' can be capped.
                posCol.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2))
                posCol.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2))
                posCol.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2))
                posCol.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2))
                posCol.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2))
                geomOut = New Projection3d(New LineString3d(posCol), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("BodyBox1") = geomOut
            End If


            'CylinderItem1
            If DimLen.Value + DimHubH.Value > 0 Then
                vTrans = New Vector(-DimHubDist.Value, 0, DimLen.Value / 2)
                vAngles = New Vector(0, Math.PI / 2, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                geomOut = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + DimHubH.Value)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("HubCylinder1") = geomOut
            End If


            'Transformation for bolt 1
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            'Bolt1
            If DimMThk.Value > 0 Then
                vTrans = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)
                'transform to the enclosure location
                oTrans = transform * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                geomOut = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("Bolt1") = geomOut
            End If

            'Bolt2
            If DimMThk.Value > 0 Then
                vTrans = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)
                'transform to the enclosure location
                oTrans = transform * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                geomOut = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("Bolt2") = geomOut
            End If

            'BoxSquareHub1
            If DimHubH.Value * 1.25 > 0 Then
                vTrans = New Vector(-DimMThk.Value / 2, -DimSW.Value / 8 + DimSW.Value * 0.5, DimLen.Value / 2 + DimHubH.Value)
                vAngles = New Vector(0, Math.PI / 2, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)

                'transform to the enclosure location 
                oTrans = transform * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                posCol = New Collection(Of Position)()
                posCol.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2))
                posCol.Add(New Position(0, DimSW.Value / 4 / 2, -DimMThk.Value / 2))
                posCol.Add(New Position(0, DimSW.Value / 4 / 2, DimMThk.Value / 2))
                posCol.Add(New Position(0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2))
                posCol.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2))
                geomOut = New Projection3d(New LineString3d(posCol), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("MountBox1") = geomOut
            End If

            'BoxSquareHub2
            If DimHubH.Value * 1.25 > 0 Then
                vTrans = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                vAngles = New Vector(0, -Math.PI / 2, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)

                'transform to the enclosure location 
                oTrans = transform * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                posCol = New Collection(Of Position)()
                posCol.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2))
                posCol.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2))
                posCol.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2))
                posCol.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2))
                posCol.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2))
                geomOut = New Projection3d(New LineString3d(posCol), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("MountBox2") = geomOut
            End If

            'Transformation for surface cover
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

            'BoxMiddleSurfaceC1
            If DimSThk.Value * 0.25 > 0 Then
                vTrans = New Vector(-DimDep.Value, 0, 0)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)
                'transform to the enclosure location 
                oTrans = transform1 * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                posCol = New Collection(Of Position)()
                posCol.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2))
                posCol.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2))
                posCol.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2))
                posCol.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2))
                posCol.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2))
                geomOut = New Projection3d(New LineString3d(posCol), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("SurfaceCoverBox1") = geomOut
            End If


            'BoxMiddleSurfaceC2
            If DimSThk.Value * 0.25 > 0 Then
                vTrans = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)

                'transform to the enclosure location
                oTrans = transform1 * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                posCol = New Collection(Of Position)()
                posCol.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2))
                posCol.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2))
                posCol.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2))
                posCol.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2))
                posCol.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2))
                geomOut = New Projection3d(New LineString3d(posCol), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("SurfaceCoverBox2") = geomOut
            End If

            'CylinderSurfaceC1
            If DimSThk.Value * 0.5 > 0 Then
                vTrans = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, DimLen.Value * 0.15)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)

                'transform to the enclosure location
                oTrans = transform1 * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                geomOut = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("SurfaceCylinder1") = geomOut
            End If

            'CylinderSurfaceC2
            If DimSThk.Value * 0.5 > 0 Then
                vTrans = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, -DimLen.Value * 0.15)
                vAngles = New Vector(0, Math.PI, 0)
                oTrans = GetTransformationMatrix(vTrans, vAngles)

                'transform to the enclosure location
                oTrans = transform1 * oTrans
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                geomOut = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                geomOut.Transform(oTrans)
                SimplePhysical.Outputs("SurfaceCylinder2") = geomOut
            End If

            'Transformation for stud ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

            'Transformation for lug ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            'Transformation for lug ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

            'Transformation for variable size ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            'Transformation for variable size ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

            'Transformations for side mounted ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            'Transformations for side mounted ports
            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform = GetTransformationMatrix(vTrans, vAngles)

            vTrans = New Vector(0, 0, 0)
            vAngles = New Vector(0, 0, 0)
            transform1 = GetTransformationMatrix(vTrans, vAngles)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#Region "Evaluate the Equipment"

    ''' <summary>
    ''' Each assembly output follows the same rules. It is skipped if the user deleted it and
    ''' created if it does not exist yet. Otherwise it is re-evaluated only when the user has not
    ''' taken control of it. CanDeleteIndependently then tracks that user-control state.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must run first: both cable-port methods read _equipment for the part number and the
            ' placement matrix.
            _equipment = DirectCast(Me.Occurrence, Equipment)

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If (Not IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Set after create or evaluate so it reflects the output as it now stands,
                ' including one just created.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                If (CablePort1.Output Is Nothing) Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If (Not IsBehaviorControlledByUser(CablePort1.Output)) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If


            ' Called last, after both outputs exist; its body is empty, so it has no effect on the
            ' occurrence.
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds port index 1 on the equipment, keyed by the part's number, and places it at once
    ''' through EvaluateCablePort1. A new port therefore ends up where a re-evaluated one would be.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim newCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment)
        CType(newCablePort, GenericPort).PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim cablePort1BO As BusinessObject = newCablePort
        EvaluateCablePort1(cablePort1BO)
        Return cablePort1BO
    End Function

    ''' <summary>
    ''' The port is placed by point and direction. Its local frame has origin (-DimHubDist, 0,
    ''' -(DimLen + 2*DimHubH)/2) and a π/2 turn about Y. The equipment matrix multiplies that frame
    ''' so the port follows the occurrence. Defaults give z = -0.085328125, equal to -(DimLen/2 +
    ''' DimHubH), the same z as MountBox2.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.PickPointAndDirection
        Dim vTrans = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim vAngles = New Vector(0, Math.PI / 2, 0)
        ' GetTransformationMatrix declares no return type, so its result is cast to Matrix4X4
        ' before the multiply.
        Dim oTrans = _equipment.Matrix * DirectCast(GetTransformationMatrix(vTrans, vAngles), Matrix4X4)
        CType(port, DistributionPort).Location = oTrans.Origin
        ' Location takes the composed origin and the normal takes its X axis. With the π/2 turn
        ' about Y, entries 0-2 of the local matrix are (0, 0, -1), pointing toward -Z.
        CType(port, DistributionPort).NormalVector = oTrans.XAxis
    End Sub


    ''' <summary>
    ''' Creates the datum as a shape named "DatumPoint1" in the Maintenance aspect, oriented on X at
    ''' the local origin, then runs the same evaluation used on later passes.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position = New Position(0, 0, 0)
        Dim genericShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Maintenance, AxisDirection.X, position)
        Dim datumPoint1 As BusinessObject = genericShape
        EvaluateDatumPoint1(datumPoint1)
        Return datumPoint1
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim shape As GenericShape = DirectCast(businessObject, GenericShape)
        Dim newPosInLocalCS = New Position(0, 0, 0)
        ' Re-pinned to the local origin on every evaluation, so the datum stays at the
        ' occurrence's origin as the equipment moves.
        SetChildPositonRelativeToParent(shape, newPosInLocalCS)

    End Sub
#End Region
    ' Trig functions that obey the SmartPlant sign convention
    Private Function ArcTan(ByVal d As Double) As Double
        ' Math.Atan returns radians between -π/2 and π/2 and takes no quadrant information.
        Return Math.Atan(d)
    End Function
#Region "Evaluate the Custom WeightCG"

    ''' <summary>
    ''' The empty body means no custom weight or centre of gravity is computed for this equipment.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

#Region "PipingPort class"
    ''' <summary>
    ''' Holds a flat copy of a pipe port definition's values, with NPD split into a size and a unit
    ''' string.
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
            ' Only termination class 5 keeps the definition's projection and seating depth; other
            ' classes get 0. The combined fields FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are still copied unchanged in every case.
            If (pipePortDef.TerminationClass = 5) Then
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
#End Region


End Class
