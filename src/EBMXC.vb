Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


<SymbolVersion("1.0.0.0"),VariableOutputsAttribute(),CacheOption(CacheOptionType.DotNetCache)> _
Public Class EBMXC : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

    <InputCatalogPartAttribute(1)> _
	Public InputCatalogPart As InputCatalogPart

    <InputDoubleAttribute(2, "DimA", "A", 0.82296)>
    Public DimA As InputDouble 

    <InputDoubleAttribute(3, "DimB", "B", 0.413512)>
    Public DimB As InputDouble 

    <InputDoubleAttribute(4, "DimC", "C", 0.719074)>
    Public DimC As InputDouble 

    <InputDoubleAttribute(5, "DimControlDia", "Control Conduit Diameter", 0.0254)>
    Public DimControlDia As InputDouble 

    <InputDoubleAttribute(6, "DimD", "D", 0.344424)>
    Public DimD As InputDouble 

    <InputDoubleAttribute(7, "DimDrainDia", "Breather/Drain Diameter", 0.0127)>
    Public DimDrainDia As InputDouble 

    <InputDoubleAttribute(8, "DimE", "E", 0.69215)>
    Public DimE As InputDouble 

    <InputDoubleAttribute(9, "DimF", "F", 0.1524)>
    Public DimF As InputDouble 

    <InputDoubleAttribute(10, "DimG", "G", 0.0762)>
    Public DimG As InputDouble 

    <InputDoubleAttribute(11, "DimJ", "J", 0.079248)>
    Public DimJ As InputDouble 

    <InputDoubleAttribute(12, "DimK", "K", 0.083312)>
    Public DimK As InputDouble 

    Private Const PI As Double = Math.PI
    
    Private _equipment As Equipment

	<AssemblyOutputAttribute(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.ReadOnly)>
    Public DatumPoint1 As AssemblyOutput

	<AssemblyOutputAttribute(2, "CablePort1")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

	<AssemblyOutputAttribute(3, "CablePort2")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

	<AssemblyOutputAttribute(4, "CablePort3")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput

	<AssemblyOutputAttribute(5, "CablePort4")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort4 As AssemblyOutput

	<AssemblyOutputAttribute(6, "CablePort5")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort5 As AssemblyOutput

	<AssemblyOutputAttribute(7, "CablePort6")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort6 As AssemblyOutput

    <AspectAttribute("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition


	Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
		'Create rotation matrix based on provided euler angles 
		Dim sy As Double = Math.Sin(eulerAngles.Y * 0.5)
		Dim cy As Double = Math.Cos(eulerAngles.Y * 0.5)
		Dim sz As Double = Math.Sin(eulerAngles.Z * 0.5)
		Dim cz As Double = Math.Cos(eulerAngles.Z * 0.5)
		Dim sx As Double = Math.Sin(eulerAngles.X * 0.5)
		Dim cx As Double = Math.Cos(eulerAngles.X * 0.5)
		Dim cycz As Double = cy * cz
		Dim sysz As Double = sy * sz
		Dim qx As Double = sx * cycz - cx * sysz
		Dim qy As Double = cx * sy * cz + sx * cy * sz
		Dim qz As Double = cx * cy * sz - sx * sy * cz
		Dim qw As Double = cx * cycz + sx * sysz
		Dim vQT As New Matrix4X4()
		vQT.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
		vQT.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
		vQT.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
		vQT.SetIndexValue(3, 0)
		vQT.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
		vQT.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
		vQT.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
		vQT.SetIndexValue(7, 0)
		vQT.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
		vQT.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
		vQT.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
		vQT.SetIndexValue(11, 0)
		'Create translation matrix
		vQT.SetIndexValue(12, translation.X)
		vQT.SetIndexValue(13, translation.Y)
		vQT.SetIndexValue(14, translation.Z)
		vQT.SetIndexValue(15, 1)
		Return vQT
	End Function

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
		Public Sub New(pipePortDef As PipePortDef)
			EndPractice = pipePortDef.EndPractice
			EndPreparation = pipePortDef.EndPreparation
			EndStandard = pipePortDef.EndStandard
			FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
			FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
			FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
			FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
			If pipePortDef.TerminationClass = 5 Then
				FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
				SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
			Else
				FlangeProjection = 0
				SeatingDepth = 0
			End If
			FlowDirection = CInt(pipePortDef.FlowDirection)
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

	

	Protected Overrides Sub ConstructOutputs()
		Try
           Dim oSGOHelper As New SymbolGeometryHelper()
           'START CODE. DO NOT EDIT AFTER THIS LINE 
''PROPERTIES
    
    Dim oPartPrismTranslation As Vector
    Dim oPartPrismRotation As Vector
    Dim oPartPrismMatrix As New Matrix4X4()

    Dim vPortPrismMatrix As New Matrix4X4()

''SHAPES DRAWING

    oPartPrismTranslation = New Vector(0.0, 0.0, 0.0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimA.Value > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.5, 0, DimA.Value * 0.5)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimD.Value * 0.15 / 2 / 2, DimA.Value)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ClampBolt1") = Cylinder
        End If
   
   If DimB.Value > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value / 2, DimB.Value / 2, 0)
            oPartPrismRotation = New Vector(0, 0, -PI / 2)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimD.Value * 0.15 / 2 / 2, DimB.Value)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ClampBolt2") = Cylinder
        End If
   
   If (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.525, 0, DimA.Value / 2 - DimA.Value * 0.025)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("ClampBox1") = box
        End If
   
   If (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.525, 0, -DimA.Value / 2 + DimA.Value * 0.025)
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("ClampBox2") = box
        End If
   
   If (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.525, -DimB.Value / 2 + DimB.Value * 0.025, 0)
            oPartPrismRotation = New Vector(0, 0, PI / 2)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox2 As Collection(Of Position) = New Collection(Of Position)
            profilebox2.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, -DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox2)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("ClampBox3") = box
        End If
   
   If (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.525, DimB.Value / 2 - DimB.Value * 0.025, 0)
            oPartPrismRotation = New Vector(0, 0, -PI / 2)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox2 As Collection(Of Position) = New Collection(Of Position)
            profilebox2.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, -DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
            profilebox2.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox2)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("ClampBox4") = box
        End If
   
    oPartPrismTranslation = New Vector(0.0, 0.0, 0.0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimD.Value * 0.15 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.095)
            oPartPrismRotation = New Vector(0, 0, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlCylinder1") = Cylinder
        End If
   
   If DimD.Value * 0.15 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.155)
            oPartPrismRotation = New Vector(0, 0, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlCylinder2") = Cylinder
        End If
   
   If DimD.Value * 0.15 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.215)
            oPartPrismRotation = New Vector(0, 0, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlCylinder3") = Cylinder
        End If
   
   If DimD.Value * 0.15 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.275)
            oPartPrismRotation = New Vector(0, 0, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlCylinder4") = Cylinder
        End If
   
    oPartPrismTranslation = New Vector(0.0, 0.0, 0.0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimE.Value > 0 Then
            oPartPrismTranslation = New Vector(-DimK.Value, 0, DimE.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimG.Value / 2, DimE.Value)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlConduit1") = Cylinder
        End If
   
   If DimE.Value > 0 Then
            oPartPrismTranslation = New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimControlDia.Value / 2, DimE.Value)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlConduit2") = Cylinder
        End If
   
   If DimE.Value > 0 Then
            oPartPrismTranslation = New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, DimE.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimDrainDia.Value / 2, DimE.Value)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("ControlConduit3") = Cylinder
        End If
   
    oPartPrismTranslation = New Vector(0.0, 0.0, 0.0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimD.Value * 0.4 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.05, 0, 0)
            oPartPrismRotation = New Vector(0, PI, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimD.Value * 0.4, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("EnclosureBox1") = box
        End If
   
   If DimD.Value * 0.15 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.45, 0, 0)
            oPartPrismRotation = New Vector(0, PI, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.8 / 2, DimA.Value * 0.9 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.8 / 2, DimA.Value * 0.9 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimD.Value * 0.15, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("EnclosureBox2") = box
        End If
   
   If DimD.Value * 0.2 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.6, 0, 0)
            oPartPrismRotation = New Vector(0, PI, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimD.Value * 0.2, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("EnclosureBox3") = box
        End If
   
   If DimA.Value * 0.1 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.15 / 2 - DimD.Value * 0.45, DimB.Value * 0.025 / 2 + DimB.Value * 0.8 / 2, DimA.Value / 2 - DimA.Value * 0.025 - ((DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025))
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimA.Value * 0.1, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("EnclosureBox4") = box
        End If
   
   If DimA.Value * 0.1 > 0 Then
            oPartPrismTranslation = New Vector(-DimD.Value * 0.15 / 2 - DimD.Value * 0.45, DimB.Value * 0.025 / 2 + DimB.Value * 0.8 / 2, -DimA.Value / 2 + DimA.Value * 0.025 + (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025)
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox1 As Collection(Of Position) = New Collection(Of Position)
            profilebox1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
            profilebox1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox1)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimA.Value * 0.1, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("EnclosureBox5") = box
        End If
   
   Dim bCapped As Boolean = True
			oPartPrismTranslation = New Vector((-DimD.Value * 0.8), 0, 0)

			oPartPrismRotation = New Vector(0, Math.PI, 0)
			vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
			vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

			oSGOHelper.SetActiveMatrix(New Matrix4X4())
			Dim oOccConnection As OccurrenceConnection = Me.OccurrenceConnection
			Dim oTrapezoid As Projection3d = oSGOHelper.CreateTrapezoid(oOccConnection, (DimB.Value * 0.6), (DimE.Value - (DimC.Value - DimE.Value)), (DimB.Value * 0.5), ((DimE.Value - (DimC.Value - DimE.Value)) * 0.95), (DimD.Value * 0.05), bCapped)
			'Then Transform Trapezoid
			oTrapezoid.Transform(vPortPrismMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("TruncatedRectangularPrism1") = oTrapezoid
   
    oPartPrismTranslation = New Vector(-DimD.Value * 0.025, 0, 0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount1Box1") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount1Box2") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2, DimC.Value / 2 - (DimC.Value - DimE.Value))
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount1Box3") = box
        End If
   
    oPartPrismTranslation = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount2Box1") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2)
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount2Box2") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2, DimC.Value / 2 - (DimC.Value - DimE.Value))
            oPartPrismRotation = New Vector(0, PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount2Box3") = box
        End If
   
    oPartPrismTranslation = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount3Box1") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount3Box2") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2, DimC.Value / 2)
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount3Box3") = box
        End If
   
    oPartPrismTranslation = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount4Box1") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275, True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount4Box2") = box
        End If
   
   If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
            oPartPrismTranslation = New Vector(0, DimF.Value / 2, DimC.Value / 2)
            oPartPrismRotation = New Vector(0, -PI / 2, 0)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim profilebox3 As Collection(Of Position) = New Collection(Of Position)
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
            profilebox3.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
            Dim acurve As ICurve = New LineString3d(profilebox3)
            Dim vCenter As New Vector(1, 0, 0)
            Dim box As Geometry3d = New Projection3d(acurve, vCenter, DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
            box.Transform(vPortPrismMatrix)

            SimplePhysical.Outputs("Mount4Box3") = box
        End If
   
    oPartPrismTranslation = New Vector(0.0, 0.0, 0.0)
    oPartPrismRotation = New Vector(0.0, 0.0, 0.0)

    oPartPrismMatrix = GetTransformationMatrix(oPartPrismTranslation,oPartPrismRotation)
   
   If DimB.Value / 2 - DimB.Value * 0.6 / 2 > 0 Then
            oPartPrismTranslation = New Vector(-DimK.Value - DimG.Value / 2 - DimD.Value * 0.15 / 4, -DimB.Value / 2, DimA.Value * 0.275)
            oPartPrismRotation = New Vector(0, 0, PI / 2)

            vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
            vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

            oSGOHelper.SetActiveMatrix(New Matrix4X4())

            Dim Cylinder As Cylinder3d
            Cylinder = oSGOHelper.CreateCylinder(Me.OccurrenceConnection, DimD.Value * 0.15 / 2 / 2, DimB.Value / 2 - DimB.Value * 0.6 / 2)
            Cylinder.Transform(vPortPrismMatrix)
            SimplePhysical.Outputs("SwitchCylinder1") = Cylinder
        End If
   
   bCapped = True
			oPartPrismTranslation = New Vector(-DimK.Value - DimG.Value / 2 - DimD.Value * 0.15 / 4, (-DimB.Value / 2) + (DimB.Value - DimB.Value * 0.9) / 4, DimA.Value * 0.275)

			oPartPrismRotation = New Vector(0, Math.PI, 0)
			vPortPrismMatrix = GetTransformationMatrix(oPartPrismTranslation, oPartPrismRotation)
			vPortPrismMatrix = oPartPrismMatrix * vPortPrismMatrix

			oSGOHelper.SetActiveMatrix(New Matrix4X4())
			oOccConnection = Me.OccurrenceConnection
			oTrapezoid = oSGOHelper.CreateTrapezoid(oOccConnection, ((DimB.Value - DimB.Value * 0.9) / 2), (DimD.Value * 0.15 / 2), ((DimB.Value - DimB.Value * 0.9) / 2), (DimD.Value * 0.15), (DimD.Value - DimK.Value - DimG.Value / 2 - DimD.Value * 0.15 / 4), bCapped)
			'Then Transform Trapezoid
			oTrapezoid.Transform(vPortPrismMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("SwitchPrism1") = oTrapezoid
    
 '' SHAPES DRAWING ENDS HERE
		Catch ex As Exception
			Throw
		End Try
	End Sub
    
    
    Public Overrides Sub EvaluateAssembly()
		Try
            
            _equipment = CType(Me.Occurrence, Equipment)
			''DatumPoints Start Here

			If Me.DatumPoint1.HasBeenDeletedByUser = False Then
				If Me.DatumPoint1.Output Is Nothing Then
					Me.DatumPoint1.Output = Me.CreateDatumPoint1()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateDatumPoint1(Me.DatumPoint1.Output)
					End If
				End If
				Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
			End If

			If Me.CablePort1.HasBeenDeletedByUser = False Then
				If Me.CablePort1.Output Is Nothing Then
					Me.CablePort1.Output = Me.CreateCablePort1()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.CablePort1.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateCablePort1(Me.CablePort1.Output)
					End If
				End If
				Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)
			End If

			If Me.CablePort2.HasBeenDeletedByUser = False Then
				If Me.CablePort2.Output Is Nothing Then
					Me.CablePort2.Output = Me.CreateCablePort2()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.CablePort2.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateCablePort2(Me.CablePort2.Output)
					End If
				End If
				Me.CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort2.Output)
			End If

			If Me.CablePort3.HasBeenDeletedByUser = False Then
				If Me.CablePort3.Output Is Nothing Then
					Me.CablePort3.Output = Me.CreateCablePort3()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.CablePort3.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateCablePort3(Me.CablePort3.Output)
					End If
				End If
				Me.CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort3.Output)
			End If

			If Me.CablePort4.HasBeenDeletedByUser = False Then
				If Me.CablePort4.Output Is Nothing Then
					Me.CablePort4.Output = Me.CreateCablePort4()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.CablePort4.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateCablePort4(Me.CablePort4.Output)
					End If
				End If
				Me.CablePort4.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort4.Output)
			End If

			If Me.CablePort5.HasBeenDeletedByUser = False Then
				If Me.CablePort5.Output Is Nothing Then
					Me.CablePort5.Output = Me.CreateCablePort5()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.CablePort5.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateCablePort5(Me.CablePort5.Output)
					End If
				End If
				Me.CablePort5.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort5.Output)
			End If

			If Me.CablePort6.HasBeenDeletedByUser = False Then
				If Me.CablePort6.Output Is Nothing Then
					Me.CablePort6.Output = Me.CreateCablePort6()
				Else
					If Not Me.IsBehaviorControlledByUser(Me.CablePort6.Output) Then
						'Do something only when the output is created by Workbook's formula and not when reaction to the PolicyEvent/Creation event
						Me.EvaluateCablePort6(Me.CablePort6.Output)
					End If
				End If
				Me.CablePort6.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort6.Output)
			End If

            EvaluateWeightCG(Me.Occurrence) 'Where custom weight CG class implemented
        Catch ex As Exception
			Throw
		End Try
    End Sub


    
    Private Function CreateCablePort1() As BusinessObject
		Dim oCablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
		oCablePort1.PortConstraint.ReferenceGeometry = CablePort1.Output
        
		Dim CablePort1BusinessObject As BusinessObject = oCablePort1
		EvaluateCablePort1(CablePort1BusinessObject)

		Return CablePort1BusinessObject
	End Function
	Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
		'Obtain the reference of the CablePort1
		Dim oCablePort1 As CablePort = CType(businessObject, CablePort)

		oCablePort1.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement

        Dim auxTranslationcable1 As Vector = New Vector( (-DimK.Value) , 0, DimE.Value / 2) 
        Dim auxRotationcable1 As Vector = New Vector(0, PI / 2, 0)

        Dim auxMatrixcable1 As Matrix4X4
        auxMatrixcable1 = _equipment.Matrix * GetTransformationMatrix(auxTranslationcable1, auxRotationcable1)

        oCablePort1.Location = auxMatrixcable1.Origin
        oCablePort1.NormalVector = auxMatrixcable1.XAxis 
	End Sub
	Private Function CreateCablePort2() As BusinessObject
		Dim oCablePort2 As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
		oCablePort2.PortConstraint.ReferenceGeometry = CablePort2.Output
        
		Dim CablePort2BusinessObject As BusinessObject = oCablePort2
		EvaluateCablePort2(CablePort2BusinessObject)

		Return CablePort2BusinessObject
	End Function
	Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
		'Obtain the reference of the CablePort2
		Dim oCablePort2 As CablePort = CType(businessObject, CablePort)

		oCablePort2.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement

        Dim auxTranslationcable2 As Vector = New Vector( (-DimK.Value) , DimJ.Value, DimE.Value / 2) 
        Dim auxRotationcable2 As Vector = New Vector(0, PI / 2, 0)

        Dim auxMatrixcable2 As Matrix4X4
        auxMatrixcable2 = _equipment.Matrix * GetTransformationMatrix(auxTranslationcable2, auxRotationcable2)

        oCablePort2.Location = auxMatrixcable2.Origin
        oCablePort2.NormalVector = auxMatrixcable2.XAxis 
	End Sub
	Private Function CreateCablePort3() As BusinessObject
		Dim oCablePort3 As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
		oCablePort3.PortConstraint.ReferenceGeometry = CablePort3.Output
        
		Dim CablePort3BusinessObject As BusinessObject = oCablePort3
		EvaluateCablePort3(CablePort3BusinessObject)

		Return CablePort3BusinessObject
	End Function
	Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
		'Obtain the reference of the CablePort3
		Dim oCablePort3 As CablePort = CType(businessObject, CablePort)

		oCablePort3.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement

        Dim auxTranslationcable3 As Vector = New Vector( (-DimK.Value - DimK.Value / 3) , -DimJ.Value, DimE.Value / 2) 
        Dim auxRotationcable3 As Vector = New Vector(0, PI / 2, 0)

        Dim auxMatrixcable3 As Matrix4X4
        auxMatrixcable3 = _equipment.Matrix * GetTransformationMatrix(auxTranslationcable3, auxRotationcable3)

        oCablePort3.Location = auxMatrixcable3.Origin
        oCablePort3.NormalVector = auxMatrixcable3.XAxis 
	End Sub
	Private Function CreateCablePort4() As BusinessObject
		Dim oCablePort4 As New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
		oCablePort4.PortConstraint.ReferenceGeometry = CablePort4.Output
        
		Dim CablePort4BusinessObject As BusinessObject = oCablePort4
		EvaluateCablePort4(CablePort4BusinessObject)

		Return CablePort4BusinessObject
	End Function
	Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
		'Obtain the reference of the CablePort4
		Dim oCablePort4 As CablePort = CType(businessObject, CablePort)

		oCablePort4.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement

        Dim auxTranslationcable4 As Vector = New Vector( (-DimK.Value) , 0, (-DimE.Value / 2)) 
        Dim auxRotationcable4 As Vector = New Vector(0, PI / 2, 0)

        Dim auxMatrixcable4 As Matrix4X4
        auxMatrixcable4 = _equipment.Matrix * GetTransformationMatrix(auxTranslationcable4, auxRotationcable4)

        oCablePort4.Location = auxMatrixcable4.Origin
        oCablePort4.NormalVector = auxMatrixcable4.XAxis 
	End Sub
	Private Function CreateCablePort5() As BusinessObject
		Dim oCablePort5 As New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
		oCablePort5.PortConstraint.ReferenceGeometry = CablePort5.Output
        
		Dim CablePort5BusinessObject As BusinessObject = oCablePort5
		EvaluateCablePort5(CablePort5BusinessObject)

		Return CablePort5BusinessObject
	End Function
	Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
		'Obtain the reference of the CablePort5
		Dim oCablePort5 As CablePort = CType(businessObject, CablePort)

		oCablePort5.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement

        Dim auxTranslationcable5 As Vector = New Vector( (-DimK.Value) , DimJ.Value, (-DimE.Value / 2)) 
        Dim auxRotationcable5 As Vector = New Vector(0, PI / 2, 0)

        Dim auxMatrixcable5 As Matrix4X4
        auxMatrixcable5 = _equipment.Matrix * GetTransformationMatrix(auxTranslationcable5, auxRotationcable5)

        oCablePort5.Location = auxMatrixcable5.Origin
        oCablePort5.NormalVector = auxMatrixcable5.XAxis 
	End Sub
	Private Function CreateCablePort6() As BusinessObject
		Dim oCablePort6 As New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
		oCablePort6.PortConstraint.ReferenceGeometry = CablePort6.Output
        
		Dim CablePort6BusinessObject As BusinessObject = oCablePort6
		EvaluateCablePort6(CablePort6BusinessObject)

		Return CablePort6BusinessObject
	End Function
	Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
		'Obtain the reference of the CablePort6
		Dim oCablePort6 As CablePort = CType(businessObject, CablePort)

		oCablePort6.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement

        Dim auxTranslationcable6 As Vector = New Vector( (-DimK.Value - DimK.Value / 3) , -DimJ.Value, (-DimE.Value / 2)) 
        Dim auxRotationcable6 As Vector = New Vector(0, PI / 2, 0)

        Dim auxMatrixcable6 As Matrix4X4
        auxMatrixcable6 = _equipment.Matrix * GetTransformationMatrix(auxTranslationcable6, auxRotationcable6)

        oCablePort6.Location = auxMatrixcable6.Origin
        oCablePort6.NormalVector = auxMatrixcable6.XAxis 
	End Sub

''''DatumPoint
    
    Private Function CreateDatumPoint1() As BusinessObject
		
		Dim DatumPosition As New Position(0, 0, 0)
		Dim oDatumPoint1 As GenericShape = MyBase.CreateDatumShape("DatumPoint1", AspectID.Structure, AxisDirection.XPositive, DatumPosition, False)

		' Obtain the reference of the BusinessObject
		Dim DatumPoint1BusinessObj As BusinessObject = oDatumPoint1
		EvaluateDatumPoint1(DatumPoint1BusinessObj)

		Return DatumPoint1BusinessObj
	End Function
	Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
		Dim oDatumPoint1 As GenericShape = CType(businessObject, GenericShape)
        Dim translate As Position = New Position(0, 0, 0)
		Me.SetChildPositonRelativeToParent(oDatumPoint1, translate)
	End Sub
''''DatumPoint

    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = System.Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

 End Class
