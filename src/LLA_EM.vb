' Builds a parametric equipment symbol from ten length inputs. ConstructOutputs turns them into
' rectangular prisms and cylinders on the physical aspect, and EvaluateAssembly creates or
' refreshes a datum point and two cable ports for the placed occurrence. Every solid and port is
' positioned by GetTransformationMatrix, which turns a local offset and Euler angles into a 4x4
' matrix. EvaluateAssembly stores the occurrence in _equipment before any port is created or
' evaluated, because the port code reads the part number and placement matrix from it. The nested
' PipingPort class copies values from a pipe port definition into plain fields.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle.Extensions

''' <summary>
''' LLA_EM Assembly
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class LLA_EM
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Class to hold properties of PipePortDefinition
    ''' </summary>
    Private Class PipingPort
        ''' <summary>
        ''' The constructor fills these fields once from the matching properties of the definition,
        ''' and nothing else in this class writes them.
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

        ''' <summary>PipingPort class constructor</summary>
        ''' <paramref name="pipePortDef">Piping port definition</paramref>
        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the definition's values only for termination
            ' class 5 and are forced to zero for any other class, while
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth always keep the raw
            ' values.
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
            ' NPD is split into a numeric size and a separate units string, so the two must be
            ' read together to interpret the size.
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
    ''' Set from Occurrence at the start of EvaluateAssembly; the cable port create and evaluate
    ''' helpers read its part number and matrix, so they must run only after that assignment.
    ''' </summary>
    Private _equipment As Equipment
    ''' <summary>InputCatalogPart dimension</summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Each InputDouble gives the input index, name, description and default value, and indices 2
    ''' to 11 follow the catalog part at index 1. With the default H of 0.06858, H/1.5 is 0.04572
    ''' and H/1.8 is 0.0381, values the geometry below uses again and again.
    ''' </summary>
    <InputDouble(2, "DimMLLA_A", "Length", 1.329182)>
    Public DimMLLA_A As InputDouble

    <InputDouble(3, "DimMLLA_A2", "A2", 0.515366)>
    Public DimMLLA_A2 As InputDouble

    <InputDouble(4, "DimMLLA_A3", "A3", 1.066038)>
    Public DimMLLA_A3 As InputDouble

    <InputDouble(5, "DimMLLA_A4", "A4", 1.249172)>
    Public DimMLLA_A4 As InputDouble

    <InputDouble(6, "DimMLLA_A5", "A5", 0.040132)>
    Public DimMLLA_A5 As InputDouble

    <InputDouble(7, "DimMLLA_Dia", "Port Diameter", 0.038354)>
    Public DimMLLA_Dia As InputDouble

    <InputDouble(8, "DimMLLA_H", "Height", 0.06858)>
    Public DimMLLA_H As InputDouble

    <InputDouble(9, "DimMLLA_H2", "H2", 0.067818)>
    Public DimMLLA_H2 As InputDouble

    <InputDouble(10, "DimMLLA_W", "Width", 0.157988)>
    Public DimMLLA_W As InputDouble

    <InputDouble(11, "DimMLLA_W2", "W2", 0.09144)>
    Public DimMLLA_W2 As InputDouble


    ''' <summary>
    ''' Outputs are numbered 1 to 3 in the order EvaluateAssembly handles them, and the
    ''' CustomPropertyManagement attribute names the interface whose properties are managed on each
    ''' output.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Receives every solid ConstructOutputs names: Body, Body2, Body3, Body4, Housing, Lens, Lens2
    ''' and Terminal to Terminal4.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Calculate Transformation Matrix with euler angles
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Half-angle sines and cosines of each Euler component are the inputs to the unit
        ' quaternion built below.
        Dim sy As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cy As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sz As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cz As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sx As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cx As Double = System.Math.Cos(eulerAngles.X / 2)
        ' initialize quaterntions from euler angles
        Dim w As Double = cy * cz
        ' w and x are partial products shared by qx and qw.
        Dim x As Double = sy * sz
        ' The four quaternion components combine the X, Y and Z half-angle rotations into one
        ' rotation.
        Dim qx As Double = sx * w - cx * x
        Dim qy As Double = cx * sy * cz + sx * cy * sz
        Dim qz As Double = cx * cy * sz - sx * sy * cz
        Dim qw As Double = cx * w + sx * x
        ' Indices 0 to 10 hold the rotation, with 3, 7 and 11 set to zero. For angles (0, 0, 0)
        ' every sine is 0, so qw = 1 and the rest are 0, giving an identity rotation. For (0, PI,
        ' 0), sy = 1 and cy = 0, so qy = 1 and qw = 0; index 0 becomes -1, index 5 becomes 1 and
        ' index 10 becomes -1, a half turn about Y that reverses X and Z.
        Dim m As New Matrix4X4()
        m.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        m.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        m.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        m.SetIndexValue(3, 0)
        m.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        m.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        m.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        m.SetIndexValue(7, 0)
        m.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        m.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        m.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        m.SetIndexValue(11, 0)
        ' The translation goes to indices 12 to 14, and index 15 is 1.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1)
        ' Returned as Object, so callers convert it to Matrix4X4 on assignment or with CType.
        Return m
    End Function

    ''' <summary>
    ''' Typically used to create physical aspect outputs and any other required non-physical outputs such as ports.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim geometryHelper As SymbolGeometryHelper
        Try
            geometryHelper = New SymbolGeometryHelper()
            ' Each block below replaces this value with its own matrix before use.
            Dim matrix As Matrix4X4 = New Matrix4X4
            Dim lineString As LineString3d
            Dim geomProjection As Projection3d
            Dim centerPoint As Vector
            Dim eulerAngles As Vector
            ' Each block is guarded by the length it projects or extrudes, so a zero or negative
            ' input skips that solid instead of building a degenerate one. Dividing by a positive
            ' constant keeps the sign, so this test is the same as A > 0.
            If (DimMLLA_A.Value / 1.079) > 0.0# Then
                ' X is minus half the projection length. The Z term H - H/1.8 - (H - H/1.5)
                ' reduces to H/1.5 - H/1.8, which is 0.00762 at the default H, so the Z center
                ' with defaults is -0.01905 - 0.00762 = -0.02667.
                centerPoint = New Vector(-(DimMLLA_A.Value / 1.079) / 2, 0, -(DimMLLA_H.Value / 1.8) / 2 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref:-(DimMLLA_H.Value / 1.8) / 2 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                ' Five corners trace a closed rectangle in the YZ plane at X = 0, with the fifth
                ' repeating the first to close the loop. The rectangle is centered on the local
                ' origin, and only the matrix moves it.
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                ' Body's profile is W/1.1 wide and H/1.8 high, about 0.1436 by 0.0381 with
                ' defaults, so after the Z offset of -0.02667 it spans Z from -0.04572 to
                ' -0.00762.
                pointCollection_102.Add(New Position(0, -(DimMLLA_W.Value / 1.1) / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                pointCollection_102.Add(New Position(0, DimMLLA_W.Value / 1.1 / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                pointCollection_102.Add(New Position(0, DimMLLA_W.Value / 1.1 / 2, DimMLLA_H.Value / 1.8 / 2, False))
                pointCollection_102.Add(New Position(0, -(DimMLLA_W.Value / 1.1) / 2, DimMLLA_H.Value / 1.8 / 2, False))
                pointCollection_102.Add(New Position(0, -(DimMLLA_W.Value / 1.1) / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                lineString = New LineString3d(pointCollection_102)
                ' Extruded along local +X by A/1.079, about 1.2319 with defaults.
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value / 1.079, True)
                ' Transform alone places the solid, since the active matrix set above is a new
                ' Matrix4X4.
                geomProjection.Transform(matrix)
                ' Assigning to a named output of the aspect registers the solid, and each name is
                ' written at most once per call.
                SimplePhysical.Outputs("Body") = geomProjection
            End If
            If (DimMLLA_A.Value / 1.079) > 0.0# Then
                ' Body2 is H/1.5 - H/1.8 high (0.00762 at the default H) and centered half that
                ' below zero. It spans Z from -0.00762 to 0, directly on top of Body, over the
                ' same X length.
                centerPoint = New Vector(-(DimMLLA_A.Value / 1.079) / 2, 0, (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref: (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                ' The profile is narrower, W/1.75 wide, about 0.0903 with defaults.
                pointCollection_102.Add(New Position(0, (-(DimMLLA_W.Value / 1.75) / 2), (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2), False))
                pointCollection_102.Add(New Position(0, (DimMLLA_W.Value / 1.75 / 2), (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2), False))
                pointCollection_102.Add(New Position(0, (DimMLLA_W.Value / 1.75 / 2), (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                pointCollection_102.Add(New Position(0, (-(DimMLLA_W.Value / 1.75) / 2), (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                pointCollection_102.Add(New Position(0, (-(DimMLLA_W.Value / 1.75) / 2), (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2), False))
                lineString = New LineString3d(pointCollection_102)
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value / 1.079, True)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Body2") = geomProjection
            End If
            ' Body3 and Body4 are end plates H/8 thick (0.0085725 with defaults), full width W and
            ' H/1.5 high. With defaults they span Z from -0.04572 to 0, covering Body and Body2
            ' together.
            If (DimMLLA_H.Value / 8) > 0.0# Then
                ' Placed at X = -A4/2, which is -0.624586 with defaults, the negative end of the
                ' A4 span.
                centerPoint = New Vector(-DimMLLA_A4.Value / 2, 0, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref: (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                ' The profile height H/1.8 + (H/1.5 - H/1.8) reduces to H/1.5, centered on the
                ' local origin.
                pointCollection_102.Add(New Position(0, -DimMLLA_W.Value / 2, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W.Value / 2, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W.Value / 2, ((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W.Value / 2, ((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W.Value / 2, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                lineString = New LineString3d(pointCollection_102)
                ' Extruded H/8 along X, the same thickness Body4 uses.
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_H.Value / 8, True)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Body3") = geomProjection
            End If
            If (DimMLLA_H.Value / 8) > 0.0# Then
                ' X = A4/2 - H/8, which is 0.616013 with defaults, so the extrusion of H/8 ends at
                ' A4/2 and mirrors Body3 at the positive end.
                centerPoint = New Vector((-(DimMLLA_H.Value / 8) + DimMLLA_A4.Value / 2), 0, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref:-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                pointCollection_102.Add(New Position(0, -DimMLLA_W.Value / 2, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W.Value / 2, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W.Value / 2, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W.Value / 2, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W.Value / 2, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                lineString = New LineString3d(pointCollection_102)
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_H.Value / 8, True)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Body4") = geomProjection
            End If
            ' Housing is W2 wide and (H - H/1.5)/1.5 high (0.01524 with defaults), extruded A/10.
            ' Its Z center of -0.05334 puts it from -0.06096 to -0.04572, just below the bottom of
            ' Body.
            If (DimMLLA_A.Value / 10) > 0.0# Then
                ' X is measured from the negative end of the A4 span: -A4/2 + A3, which is
                ' 0.441452 with defaults.
                centerPoint = New Vector((-DimMLLA_A4.Value / 2 + DimMLLA_A3.Value), 0, (-((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2 - DimMLLA_H.Value / 1.5))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref:- ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2 - DimMLLA_H.Value / 1.5
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                ' The profile uses W2 for width, unlike the body pieces, which use W.
                pointCollection_102.Add(New Position(0, -DimMLLA_W2.Value / 2, (-((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W2.Value / 2, (-((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W2.Value / 2, ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2), False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W2.Value / 2, ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2), False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W2.Value / 2, (-((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2), False))
                lineString = New LineString3d(pointCollection_102)
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value / 10, True)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Housing") = geomProjection
            End If
            ' Lens is W2 wide and H - H/1.5 high (0.02286 with defaults), extruded A/3. Its lower
            ' face lands at Z = -H, so with defaults it spans -0.06858 to -0.04572.
            If (DimMLLA_A.Value / 3) > 0.0# Then
                ' -(A/1.5)/1.5 equals -A/2.25, about -0.5907 with defaults.
                centerPoint = New Vector(-(DimMLLA_A.Value / 1.5) / 1.5, 0, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2) - DimMLLA_H.Value))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref:((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2) - DimMLLA_H.Value
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                ' Half-height is (H - H/1.5)/2, 0.01143 with defaults.
                pointCollection_102.Add(New Position(0, -DimMLLA_W2.Value / 2, (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W2.Value / 2, (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2), False))
                pointCollection_102.Add(New Position(0, DimMLLA_W2.Value / 2, ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2), False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W2.Value / 2, ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2), False))
                pointCollection_102.Add(New Position(0, -DimMLLA_W2.Value / 2, (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2), False))
                lineString = New LineString3d(pointCollection_102)
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value / 3, True)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Lens") = geomProjection
            End If
            ' Lens2 uses the divisor 1.48 instead of 1.5, giving a height of about 0.02224 with
            ' defaults, and its lower face is set by H2 instead of H. With defaults its Z center
            ' is about -0.0567 and its X center, -A4/2 + A2, is about -0.1092.
            If (DimMLLA_A.Value / 2.6) > 0.0# Then
                centerPoint = New Vector(-DimMLLA_A4.Value / 2 + DimMLLA_A2.Value, 0, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2) - DimMLLA_H2.Value))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref : ((DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2) - DimMLLA_H2.Value
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim pointCollection_102 As Collection(Of Position) = New Collection(Of Position)
                ' Half-height is (H - H/1.48)/2, about 0.01112 with defaults.
                pointCollection_102.Add(New Position(0, (-(DimMLLA_W2.Value) / 2), (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2), False))
                pointCollection_102.Add(New Position(0, ((DimMLLA_W2.Value) / 2), (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2), False))
                pointCollection_102.Add(New Position(0, ((DimMLLA_W2.Value) / 2), ((DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2), False))
                pointCollection_102.Add(New Position(0, (-(DimMLLA_W2.Value) / 2), ((DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2), False))
                pointCollection_102.Add(New Position(0, (-(DimMLLA_W2.Value) / 2), (-(DimMLLA_H.Value - DimMLLA_H.Value / 1.48) / 2), False))
                lineString = New LineString3d(pointCollection_102)
                geomProjection = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value / 2.6, True)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Lens2") = geomProjection
            End If
            ' The terminal length (A - A/1.08)/12 equals A*(0.08/1.08)/12, about 0.00820 with the
            ' default A, and it is positive whenever A is positive.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0.0# Then
                ' X = A/2 - A5, which is 0.624459 with defaults. Z is -(H/1.5)/2, -0.02286, the
                ' vertical middle of the end plates.
                centerPoint = New Vector(DimMLLA_A.Value / 2 - DimMLLA_A5.Value, 0, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref: -(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is 1.2 times half of Dia, 0.023012 with defaults. The helper builds
                ' the cylinder under the new active matrix, and Transform then applies the offset.
                geomProjection = geometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_Dia.Value * 1.2) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Terminal") = geomProjection
            End If
            ' Terminal2 and Terminal4 are guarded by A5 itself because it is their length, so a
            ' zero A5 removes both while Terminal and Terminal3 can remain.
            If DimMLLA_A5.Value > 0.0# Then
                ' This Z expression reduces to -(H/1.5)/3 - (H/1.5)/6 = -(H/1.5)/2, which is
                ' -0.02286 with defaults, the same height as Terminal. X is A/2, the same point
                ' CablePort1 uses.
                centerPoint = New Vector(DimMLLA_A.Value / 2, 0, (-((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6))
                ' A half turn about Y reverses local X and Z, so this cylinder runs the opposite
                ' way along X from Terminal4 at the other end.
                eulerAngles = New Vector(0, Math.PI, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                '(-((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is Dia/2 (0.019177 with defaults) and the length is A5 (0.040132),
                ' thinner and longer than Terminal.
                geomProjection = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_Dia.Value / 2, DimMLLA_A5.Value)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Terminal2") = geomProjection
            End If
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0.0# Then
                ' Mirrors Terminal at X = -A/2 + A5, with a half turn about Y so it runs the
                ' opposite way along X.
                centerPoint = New Vector(-DimMLLA_A.Value / 2 + DimMLLA_A5.Value, 0, (-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2))
                eulerAngles = New Vector(0, Math.PI, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                'ref:-(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                geomProjection = geometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_Dia.Value * 1.2) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Terminal3") = geomProjection
            End If
            If DimMLLA_A5.Value > 0.0# Then
                ' The same point CablePort2 uses, X = -A/2 with Z of -0.02286 at defaults. Unlike
                ' Terminal2, this cylinder has no rotation.
                centerPoint = New Vector(-DimMLLA_A.Value / 2, 0, (-((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6))
                eulerAngles = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(centerPoint, eulerAngles)
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                geomProjection = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_Dia.Value / 2, DimMLLA_A5.Value)
                geomProjection.Transform(matrix)
                SimplePhysical.Outputs("Terminal4") = geomProjection
            End If
        Catch e As Exception
            ' The rethrow keeps the original exception and stack trace; outputs assigned before
            ' the failure stay in place.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' This method is used to create outputs, place equipment components and evaluate custom interfaces.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because CreateCablePort1/2 and EvaluateCablePort1/2 read
            ' _equipment.
            _equipment = Occurrence
            'DatumPoint1 is defined as CanDeleteIndependently
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Each output follows the same pattern. It is skipped if the user deleted it,
                ' created when the slot is empty, and otherwise recomputed only while the user has
                ' not taken control of its behavior, so user edits survive re-evaluation.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output's
                ' behavior, and the flag is refreshed on every evaluation.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'CablePort1 is defined as CanDeleteIndependently
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'CablePort2 is defined as CanDeleteIndependently
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Runs last, after the ports are in place; the method body is empty.
            EvaluateWeightCG(Occurrence)
        Catch e As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates CablePort object
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Port index 1 pairs with CablePort1, and the final False is passed straight to the
        ' CablePort constructor.
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim CablePort1_AsBo As BusinessObject = port
        ' Evaluating before returning means the new port already has its placement type, location
        ' and normal when EvaluateAssembly stores it.
        EvaluateCablePort1(CablePort1_AsBo)
        Return CablePort1_AsBo
    End Function

    ''' <summary>
    ''' Evaluates custom Interface CablePort
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal outputObject As BusinessObject)
        Dim port As CablePort = outputObject
        ' The placement type is reset on every evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' The local point is (A/2, 0, -(H/1.5)/2), which is (0.664591, 0, -0.02286) with defaults,
        ' the same point Terminal2 uses.
        Dim localPortCenter As Vector = New Vector(DimMLLA_A.Value / 2, 0, (-((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6))
        Dim localPortOrientation As Vector = New Vector(0, 0, 0)
        ' Zero Euler angles give a pure translation, and combining it with the equipment matrix
        ' maps the local point into the placed occurrence.
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(localPortCenter, localPortOrientation), Matrix4X4)

        ' The origin of the combined matrix is the port location in model space.
        port.Location = transformationMatrix.Origin
        ' With no local rotation, the normal is the occurrence's X axis, and EvaluateCablePort2
        ' gives its port the same direction.
        port.NormalVector = transformationMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates CablePort object
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' Uses port index 2 and otherwise matches CreateCablePort1, including evaluating before
        ' return.
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim CablePort2_AsBo As BusinessObject = port
        EvaluateCablePort2(CablePort2_AsBo)
        Return CablePort2_AsBo
    End Function

    ''' <summary>
    ''' Evaluates custom Interface CablePort
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal outputObject As BusinessObject)
        Dim port As CablePort = outputObject
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Mirrors CablePort1 at X = -A/2, where Terminal4 sits, with the same Z of -0.02286 at
        ' defaults.
        Dim localPortCenter As Vector = New Vector(-DimMLLA_A.Value / 2, 0, (-((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6))
        Dim localPortOrientation As Vector = New Vector(0, 0, 0)
        ' This is the same matrix combination EvaluateCablePort1 uses, so re-evaluation moves both
        ' ports together with the occurrence.
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(localPortCenter, localPortOrientation), Matrix4X4)

        port.Location = transformationMatrix.Origin
        port.NormalVector = transformationMatrix.XAxis
    End Sub

    ''' <summary>
    '''  Creates DatumPoint1 - Custom Interface Datum Point
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim origin As Position = New Position(0, 0, 0)
        ' Creates the datum shape named DatumPoint1 at the local origin, passing the aspect and
        ' axis direction as raw enum casts.
        Dim datumPointBo As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), origin, False)
        Dim datumPoint_AsBo As BusinessObject = datumPointBo
        EvaluateDatumPoint1(datumPoint_AsBo)
        Return datumPoint_AsBo
    End Function

    ''' <summary>
    '''  Evaluates custom UDP Datum Point
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal outputObject As BusinessObject)
        Dim datumPoint As GenericShape = outputObject
        Dim origin As Position = New Position(0, 0, 0)
        ' Each evaluation not under user control puts the datum back at the occurrence's local
        ' origin.
        SetChildPositonRelativeToParent(datumPoint, origin)
    End Sub

    ''' <summary>
    ''' Thin wrapper over Math.Atan, returning radians between -PI/2 and PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Required by ICustomWeightCG; the empty body sets nothing on the business object passed in.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
