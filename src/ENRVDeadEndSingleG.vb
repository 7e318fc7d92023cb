''' <summary>
''' This type supports the symbols defined by Dallatia_Elecsymbol.
''' </summary>
<Ingr.SP3D.Common.Middle.Services.SymbolVersion("1.0.0.0"), Ingr.SP3D.Common.Middle.VariableOutputs(), Ingr.SP3D.Common.Middle.CacheOption(Ingr.SP3D.Common.Middle.CacheOptionType.WhenVariableOutputs)>
Public Partial Class ENRVDeadEndSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

#Region "Nested Types"
    ' This inner class can be filled in to cache the ports for
    ' improved performance.
    Private Class PipingPort

        ''' <summary>
        ''' Each field holds one value copied from a catalog PipePortDef. Enumerated catalog
        ''' values are stored as plain Long numbers, with no mapping to names.
        ''' </summary>
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        ''' <summary>
        ''' FlangeProjection and FlangeProjectionOrSocketOffset are not the same value. The
        ''' first is filtered by termination class in the constructor, and the second is always
        ''' the raw catalog value.
        ''' </summary>
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Long
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        ''' <summary>
        ''' NPD holds only the numeric size. Its unit is kept separately in NPDUnitType, so the
        ''' two must be read together.
        ''' </summary>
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

        ' Constructor assumes that the port orientation can change (e.g., a gate valve), otherwise,
        ' define the ports in terms of assembly outputs instead of in terms of parent-defined Part ports,
        ' then they will automatically inherit port orientation changes (but setting up the assembly outputs to mirror the
        ' ports is not automatic).
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            ' Every value is read once, here. All fields are numbers or strings, so a later
            ' change to pipePortDef never reaches this object.
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            ' Copied for every termination class, unlike FlangeProjection below.
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' Only butt-weld ends keep a flange projection and a seating depth. For a
            ' socket-weld port with a catalog offset of 0.01, FlangeProjectionOrSocketOffset
            ' is 0.01 but FlangeProjection is 0.
            If pipePortDef.TerminationClass = Ingr.SP3D.Common.Middle.PortTerminationClass.BUTTWELD Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                ' Zero is written for every class other than butt weld. A zero here therefore
                ' cannot be told apart from a butt-weld port whose catalog value is zero.
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If

            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' Size and unit are split here. A size of 2 has no meaning without the text stored
            ' in NPDUnitType.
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
            ' Raw catalog depth for every class. SeatingDepth above is the filtered copy.
            Me.SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Me.TerminationClass = pipePortDef.TerminationClass
            Me.TerminationSubClass = pipePortDef.TerminationSubClass
            Me.WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub

    End Class
#End Region

#Region "Class Data"
    'Reference the equipment
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    ''' <summary>
    ''' Comm: The catalog part which specifies the geometry for this custom assembly.
    ''' It is recommended to use the Catalog Browser (Menu: Project / Catalog / Parts) to search and examine your (preferably 3 digit) parts and populate the property data in the outputs and CatalogPartInputs.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputCatalogPart(1)>
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart

    ''' <summary>
    ''' DimENR_BD: Outside diameter of bolt.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)>
    Public DimENR_BD As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_CBW: Horizontal distance from bolt centerline to enclousre centerline.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(3, "DimENR_CBW", "Bolt to Center Horizontal Distance", 0.0333375)>
    Public DimENR_CBW As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_H: Horizontal dimension (diameter) for a cylindrical enclosure or height for an enclosure with square cross section.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)>
    Public DimENR_H As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_CBV: Vertical distance from bolt centerline to enclousre centerline.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(5, "DimENR_CBV", "Bolt to Center Vertical Distance", 0.0746125)>
    Public DimENR_CBV As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_HB: Vertical distance from the top (-) and bottom (+) outside surface of the enclosure to the bolt centerlines.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(6, "DimENR_HB", "Bolt Vertical Distance", 0.149225)>
    Public DimENR_HB As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_HU: Diameter of the adjustable hub.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(7, "DimENR_HU", "Hub Size", 0.0127)>
    Public DimENR_HU As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_L: Horizontal dimension (diameter) for a cylindrical enclosure or longitudinal dimension for an enclosure with a squareCross section.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(8, "DimENR_L", "Enclosure Length", 0.2032)>
    Public DimENR_L As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimENR_TH: Total height of enclosure
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(9, "DimENR_TH", "Total Height", 0.17065625)>
    Public DimENR_TH As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' DimEBBR_A:
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(10, "DimEBBR_A", "A", 0.0889)>
    Public DimEBBR_A As Ingr.SP3D.Common.Middle.InputDouble
#End Region

#Region "Symbol Outputs"

    ''' <summary>
    ''' Comm: Datum point for equipment base center.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutput(1, "DatumPoint1")>
    <Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagement("IJUADATUMSHAPE", Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus.Delete)>
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' Comm: Cable tray connection to equipment
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutput(2, "CablePort1")>
    <Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagement("IJNOZZLEORIENTATION", Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus.Read)>
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

#End Region

#Region "Physical Aspect"
    ''' <summary>
    ''' The catalog Part's physical aspect definition contains all of the 3D graphic
    ''' output definitions. This is where symbol geometry like cylinders, boxes, 
    ''' prism, etc are created.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Aspect("Physical", "Physical Aspect", Ingr.SP3D.Common.Middle.AspectID.SimplePhysical)>
    Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition

#End Region

End Class
