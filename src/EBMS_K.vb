' Builds a parametric equipment symbol from twelve numeric inputs. ConstructOutputs draws the
' physical body from extruded rectangles, cylinders and one trapezoid. EvaluateAssembly creates or
' re-evaluates a datum point and six cable ports on the equipment occurrence.
' GetTransformationMatrix turns a translation and three Euler angles into a 4x4 matrix and places
' every shape and every cable port, so ports 1, 3 and 5 share their local frames with conduit
' cylinders 1, 3 and 2. The _equipment field is filled at the start of EvaluateAssembly and must
' be set before any port method runs, because those methods read its part number and matrix. Most
' shapes are skipped when their computed size is not positive.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The class attributes mark the outputs as variable, give the symbol version and select cached
''' evaluation. The first argument of each input and output attribute below is its index: 1 to 13
''' for inputs and 1 to 7 for outputs.
''' </summary>
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
<CacheOption(CacheOptionType.Cached)> _
Public Class EBMS_K

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the equipment occurrence, cast from Occurrence as the first step of EvaluateAssembly.
    ''' It is Nothing before that. The cable port create and evaluate methods read its
    ''' Part.PartNumber and Matrix, so they may only run after it is set.
    ''' </summary>
    Dim _equipment As Equipment

    ''' <summary>
    ''' Input 1 is the catalogue part. Inputs 2 to 13 are the doubles DimA to DimV, and each
    ''' attribute gives the index, name, description and default value. Many sizes below come from
    ''' A-B (0.041148 at the defaults 1.095248 and 1.0541) and from 2B-A (1.012952), so changing A
    ''' or B moves the back box height, every mount box and the front prism together.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''  A
    <InputDouble(2, "DimA", "A", 1.095248)> _
    Public DimA As InputDouble

    ''  B
    <InputDouble(3, "DimB", "B", 1.0541)> _
     Public DimB As InputDouble

    ''  C
    <InputDouble(4, "DimC", "C", 1.07315)> _
     Public DimC As InputDouble

    ''  D
    <InputDouble(5, "DimD", "D", 0.3048)> _
     Public DimD As InputDouble

    ''  E
    <InputDouble(6, "DimE", "E", 0.43815)> _
     Public DimE As InputDouble

    ''  F
    <InputDouble(7, "DimF", "F", 0.504952)> _
     Public DimF As InputDouble

    ''  G
    <InputDouble(8, "DimG", "G", 0.2794)> _
     Public DimG As InputDouble

    ''  J
    <InputDouble(9, "DimJ", "J", 0.0762)> _
     Public DimJ As InputDouble

    ''  K
    <InputDouble(10, "DimK", "K", 0.08255)> _
     Public DimK As InputDouble

    ''  L
    <InputDouble(11, "DimL", "L", 0.0762)> _
     Public DimL As InputDouble

    ''  M
    <InputDouble(12, "DimM", "G", 0.273812)> _
     Public DimM As InputDouble

    ''  V
    <InputDouble(13, "DimV", "Conduit Entry Vertical Distance", 0.031242)> _
     Public DimV As InputDouble

    ''' <summary>
    ''' Output 1 is the datum point. EvaluateAssembly creates it through CreateDatumPoint1, and it
    ''' stays at the occurrence origin whatever the inputs are.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.DEFAULT)> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Outputs 2 to 7 hold cable ports numbered 1 to 6. Port 1 uses the same frame as conduit
    ''' cylinder 1, at (-K, -L, +B/2) turned π/2 about Y. With the defaults that is (-0.08255,
    ''' -0.0762, 0.52705).
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.PARAMETRIC_BY_KEY)> _
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Port 2 keeps port 1's X and Y but sits at Z = -B/2, so the pair marks both ends of the span
    ''' B along Z.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.PARAMETRIC_BY_KEY)> _
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Port 3 shares conduit cylinder 3's frame at (-K, +L, +B/2).
    ''' </summary>
    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.PARAMETRIC_BY_KEY)> _
    Public CablePort3 As AssemblyOutput

    ''' <summary>
    ''' Port 4 pairs with port 3, at the same X and Y but Z = -B/2.
    ''' </summary>
    <AssemblyOutput(5, "CablePort4")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.PARAMETRIC_BY_KEY)> _
    Public CablePort4 As AssemblyOutput


    ''' <summary>
    ''' Port 5 shares conduit cylinder 2's frame on the centre line at (-K+V, 0, +B/2). With the
    ''' defaults K = 0.08255 and V = 0.031242, its X is -0.051308.
    ''' </summary>
    <AssemblyOutput(6, "CablePort5")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.PARAMETRIC_BY_KEY)> _
    Public CablePort5 As AssemblyOutput


    ''' <summary>
    ''' Port 6 pairs with port 5 at Z = -B/2.
    ''' </summary>
    <AssemblyOutput(7, "CablePort6")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.PARAMETRIC_BY_KEY)> _
    Public CablePort6 As AssemblyOutput


    ''' <summary>
    ''' ConstructOutputs fills this aspect's Outputs collection by name. A guarded shape whose size
    ''' test fails gets no entry under its name on that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

    '[PipingPort for Nozzle or Conduit]
    Private Class PipingPort
        ''' <summary>
        ''' These fields form a plain snapshot of a PipePortDef. The constructor fills them once,
        ''' and nothing in the class changes them afterwards.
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
        ''' Copies each property of the given definition into the matching field. A Nothing argument
        ''' fails on the first property read, before any field is set.
        ''' </summary>
        Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Flange projection and seating depth keep their values only for termination class 5
            ' and are zero for any other class. The combined fields FlangeProjectionOrSocketOffset
            ' and SeatingOrGrooveOrSocketDepth always hold the raw values, whatever the class.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0R
                SeatingDepth = 0.0R
            End If
            ' FlowDirection is converted with CInt and then widened into the Long field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its numeric size and its unit string, stored in
            ' two fields.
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

    'Parametric transformation matrix (Length-Front Back,Width- Left Right,Height-Up Down)
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        'For Rotation
        Dim sinHalfY As Double
        ' GetTransformationMatrix builds a 4x4 placement matrix from a translation and from Euler
        ' angles in radians about X, Y and Z. The angles become a unit quaternion, the quaternion
        ' fills the 3x3 rotation block, and the translation goes into indices 12 to 14. The
        ' function declares no return type, so callers either assign the result to a Matrix4X4
        ' variable or convert it with CType before multiplying.
        Dim cosHalfY As Double
        Dim sinHalfZ As Double
        Dim cosHalfZ As Double
        Dim sinHalfX As Double
        Dim cosHalfX As Double
        Dim cosYcosZ As Double
        Dim sinYsinZ As Double
        Dim Qx As Double
        Dim Qy As Double
        Dim Qz As Double
        Dim Qw As Double
        Dim result As Matrix4X4

        'Rotation Values
        sinHalfY = Math.Sin(eulerAngles.Y / 2.0R)
        ' Half-angle sines and cosines for each axis are the inputs to the quaternion formula. A
        ' zero angle gives a sine of 0 and a cosine of 1.
        cosHalfY = Math.Cos(eulerAngles.Y / 2.0R)
        sinHalfZ = Math.Sin(eulerAngles.Z / 2.0R)
        cosHalfZ = Math.Cos(eulerAngles.Z / 2.0R)
        sinHalfX = Math.Sin(eulerAngles.X / 2.0R)
        cosHalfX = Math.Cos(eulerAngles.X / 2.0R)

        ' These products are shared by the X and W components. For a pure Y turn of π/2, cosYcosZ
        ' = 0.7071 and sinYsinZ = 0.
        cosYcosZ = cosHalfY * cosHalfZ
        sinYsinZ = sinHalfY * sinHalfZ

        ' The quaternion components come from the half angles. For angles (0, π/2, 0) they are Qx
        ' = 0, Qy = 0.7071, Qz = 0 and Qw = 0.7071. For (0, π, 0) they are Qy = 1 and the rest 0.
        ' All-zero angles give Qw = 1 and the identity.
        Qx = (sinHalfX * cosYcosZ - cosHalfX * sinYsinZ)
        Qy = (cosHalfX * sinHalfY * cosHalfZ + sinHalfX * cosHalfY * sinHalfZ)
        Qz = (cosHalfX * cosHalfY * sinHalfZ - sinHalfX * sinHalfY * cosHalfZ)
        Qw = (cosHalfX * cosYcosZ + sinHalfX * sinYsinZ)

        result = New Matrix4X4

        ' Indices 0 to 2 hold the image of the X axis, 4 to 6 that of Y, and 8 to 10 that of Z.
        ' Tracing (0, π/2, 0): index 0 is 0.5 - 0.5 = 0, index 1 is 0, and index 2 is
        ' -2·0.7071·0.7071 = -1, so X maps to (0, 0, -1). Index 8 is 1, so Z maps to (1, 0, 0).
        ' For (0, 0, -π/2), X maps to (0, -1, 0) and Y to (1, 0, 0).
        result.SetIndexValue(0, Qw * Qw + Qx * Qx - Qy * Qy - Qz * Qz)
        result.SetIndexValue(1, 2 * Qx * Qy + 2 * Qw * Qz)
        result.SetIndexValue(2, 2 * Qx * Qz - 2 * Qw * Qy)
        ' Indices 3, 7 and 11 stay 0, so the matrix has no projective part.
        result.SetIndexValue(3, 0)
        result.SetIndexValue(4, 2 * Qx * Qy - 2 * Qw * Qz)
        result.SetIndexValue(5, Qw * Qw - Qx * Qx + Qy * Qy - Qz * Qz)
        result.SetIndexValue(6, 2 * Qy * Qz + 2 * Qw * Qx)
        result.SetIndexValue(7, 0)
        result.SetIndexValue(8, 2 * Qx * Qz + 2 * Qw * Qy)
        result.SetIndexValue(9, 2 * Qy * Qz - 2 * Qw * Qx)
        result.SetIndexValue(10, Qw * Qw - Qx * Qx - Qy * Qy + Qz * Qz)
        result.SetIndexValue(11, 0)
        'Translation
        result.SetIndexValue(12, translation.X)
        result.SetIndexValue(13, translation.Y)
        result.SetIndexValue(14, translation.Z)
        ' Index 15 is 1, which completes an affine transform. The translation in indices 12 to 14
        ' is the point to which the local origin moves.
        result.SetIndexValue(15, 1)

        Return result
    End Function

    ''' <summary>
    ''' ConstructOutputs builds each shape in a local frame and then moves it with a matrix from
    ''' GetTransformationMatrix. Most shapes are a closed rectangle in the local YZ plane, extruded
    ''' along local +X by a given length, so the rotation decides which way each shape grows. Every
    ''' shape except the front prism has its own size test, so a zero or negative input drops only
    ''' the shapes that depend on it.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim symbolGeomHelper As SymbolGeometryHelper
        Dim centerTrans As Vector
        Dim centerRot As Vector
        Try
            ' One helper serves every cylinder and the trapezoid. Its active matrix is reset to a
            ' new matrix before each shape, so only Parttransform positions the result and nothing
            ' carries over from the previous shape.
            symbolGeomHelper = New SymbolGeometryHelper
            Dim Parttransform As New Matrix4X4
            Dim Centertransform As New Matrix4X4
            Dim Mount1transform As New Matrix4X4
            Dim Mount2transform As New Matrix4X4
            Dim Mount3transform As New Matrix4X4
            Dim Mount4transform As New Matrix4X4
            Dim SideMounttransform As New Matrix4X4
            Dim pps As Collection(Of Position)
            Dim myProjection As Geometry3d

            ' Zero translation and zero angles give the identity (Qw = 1), so multiplying by
            ' Centertransform leaves each body part's matrix unchanged. Changing these two vectors
            ' would move every body shape that uses Centertransform. The mount boxes, side mount
            ' boxes and ports do not use it.
            centerTrans = New Vector(0, 0, 0)
            centerRot = New Vector(0, 0, 0)
            Centertransform = GetTransformationMatrix(centerTrans, centerRot)
            '
            'Construction the Physical Aspect
            '
            'Back Box 1
            '
            If DimM.Value * 0.45 > 0 Then
                ' The back box gets a π turn about Y, which sends the extrusion along -X. It
                ' starts at X = -0.05M and runs 0.45M to X = -0.5M, where the mid box begins. With
                ' M = 0.273812 that is from -0.0137 to -0.1369. Its cross-section is 0.8E wide in
                ' Y and 2B-A tall in Z, centred on the origin.
                centerTrans = New Vector(-DimM.Value * 0.05, 0, 0)
                centerRot = New Vector(0, Math.PI, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                ' The corners are listed in turn, and the fifth point repeats the first so the
                ' outline is closed.
                pps.Add(New Position(0, -(DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                pps.Add(New Position(0, DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                pps.Add(New Position(0, DimE.Value * 0.8 / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                pps.Add(New Position(0, -(DimE.Value * 0.8) / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                pps.Add(New Position(0, -(DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))

                ' Projection3d extrudes the outline along local (1, 0, 0) by 0.45M. Every
                ' extrusion in this method passes True as the last argument.
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimM.Value * 0.45, True)
                myProjection.Transform(Parttransform)
                ' Each output name is assigned at most once per run.
                SimplePhysical.Outputs("BackBox1") = myProjection
            End If
            '
            'Conduit Cylinder 1
            '
            If DimB.Value > 0 Then
                ' Conduit cylinder 1 uses the same translation and rotation as EvaluateCablePort1,
                ' so the cylinder and port 1 share one frame. The radius is J/2, 0.0381 at the
                ' default J, and the length is B.
                centerTrans = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' CreateCylinder takes the occurrence connection, a radius and a length. The
                ' cylinder is then moved by Parttransform, because the helper's own matrix was
                ' just reset.
                myProjection = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("ConduitCylinder1") = myProjection
            End If
            '
            'Conduit Cylinder 2
            '
            If DimB.Value > 0 Then
                ' Conduit cylinder 2 sits on the centre line Y = 0 at X = -K+V, the frame of port
                ' 5. Its radius is half that of cylinders 1 and 3: J/4, or 0.01905 at the default
                ' J.
                centerTrans = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myProjection = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("ConduitCylinder2") = myProjection
            End If
            '
            'Conduit Cylinder 3
            '
            If DimB.Value > 0 Then
                ' Cylinder 3 mirrors cylinder 1 to Y = +L, the frame of port 3.
                centerTrans = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myProjection = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("ConduitCylinder3") = myProjection
            End If
            '
            'Front Cylinder 1
            '
            If DimG.Value - DimM.Value > 0 Then
                ' The front cylinders are built only when G exceeds M. Their length is G-M, which
                ' at the defaults is 0.2794 - 0.273812 = 0.005588. Both sit at X = -M and Y = L/2
                ' with radius J/4, one at Z = 0.35C and the other at 0.3C.
                centerTrans = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.35)
                centerRot = New Vector(0, Math.PI, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myProjection = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("FrontCylinder1") = myProjection
            End If
            '
            'Front Cylinder 2
            '
            If DimG.Value - DimM.Value > 0 Then
                ' Front cylinder 2 matches front cylinder 1 but sits 0.05C lower, at Z = 0.3C.
                centerTrans = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.3)
                centerRot = New Vector(0, Math.PI, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                myProjection = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("FrontCylinder2") = myProjection
            End If
            '
            ' Front Prism 1
            '
            centerTrans = New Vector(-DimM.Value * 0.7, 0, 0)
            centerRot = New Vector(0, Math.PI, 0)
            Parttransform = GetTransformationMatrix(centerTrans, centerRot)
            Parttransform = Centertransform * Parttransform
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' The trapezoid receives 0.7E and 2B-A, then 0.6E and 0.9(2B-A), then 0.3M. At the
            ' defaults these are 0.306705, 1.012952, 0.26289, 0.911657 and 0.082144.
            myProjection = symbolGeomHelper.CreateTrapezoid(OccurrenceConnection, DimE.Value * 0.7, DimB.Value - (DimA.Value - DimB.Value), DimE.Value * 0.6, (DimB.Value - (DimA.Value - DimB.Value)) * 0.9, DimM.Value * 0.3, True)
            ' The extra matrix has 16 values and no translation, and it permutes the three axes
            ' cyclically. It is multiplied with Parttransform, so the trapezoid's own axes are
            ' rearranged as part of the single placement transform.
            myProjection.Transform(Parttransform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("FrontPrism1") = myProjection
            '
            'Hinge Box 1(Up)
            '
            If (DimM.Value * 0.2 > 0) Then
                ' The hinge boxes sit at X = -0.125M - 0.5M = -0.625M and Y = F/2, one at Z =
                ' +0.375C and one at -0.375C. The -π/2 turn about Z sends the extrusion to -Y, so
                ' each box runs 0.2M inward from Y = F/2. With F = 0.504952 and M = 0.273812, that
                ' is from 0.2525 to 0.1977.
                centerTrans = New Vector(-DimM.Value * 0.25 / 2 - DimM.Value * 0.5, DimF.Value * 0.5, DimC.Value * 0.375)
                centerRot = New Vector(0, 0, -Math.PI / 2)

                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                ' The profile is 0.25M by 0.15C. After the turn about Z, local Y lies along body
                ' X, so the 0.25M side spans X = -0.5M to -0.75M.
                pps.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.25 / 2, -(DimC.Value * 0.15) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.25) / 2, DimC.Value * 0.15 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))

                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimM.Value * 0.2, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("HingeBox1") = myProjection
            End If
            '
            'Hinge Box 2(Down)
            '
            If (DimM.Value * 0.2 > 0) Then
                ' Hinge box 2 is identical to hinge box 1 apart from Z = -0.375C.
                centerTrans = New Vector(-DimM.Value * 0.25 / 2 - DimM.Value * 0.5, DimF.Value * 0.5, -DimC.Value * 0.375)
                centerRot = New Vector(0, 0, -Math.PI / 2)

                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.25 / 2, -(DimC.Value * 0.15) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.25) / 2, DimC.Value * 0.15 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))

                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimM.Value * 0.2, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("HingeBox2") = myProjection
            End If
            '
            'Mid Box 1
            '
            If (DimM.Value * 0.2 > 0) Then
                ' The mid box has the full E by C cross-section. It starts at X = -0.5M and is
                ' extruded 0.2M toward -X, ending at X = -0.7M, where the front prism begins.
                centerTrans = New Vector(-DimM.Value * 0.5, 0, 0)
                centerRot = New Vector(0, Math.PI, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Centertransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                pps.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                pps.Add(New Position(0, DimE.Value / 2, -DimC.Value / 2, False))
                pps.Add(New Position(0, DimE.Value / 2, DimC.Value / 2, False))
                pps.Add(New Position(0, -DimE.Value / 2, DimC.Value / 2, False))
                pps.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))

                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimM.Value * 0.2, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("MidBox1") = myProjection

            End If
            '
            'Mount 1 Box 1
            '
            centerTrans = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            centerRot = New Vector(0, 0, 0)
            Mount1transform = GetTransformationMatrix(centerTrans, centerRot)
            ' Box 1 is built only while 0.15A exceeds A-B, that is, while B > 0.85A. At the
            ' defaults, 0.164287 - 0.041148 = 0.123139, which is also its extrusion length.
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0) Then
                ' Box 1 sits at Y = D/2 and Z = B - A/2, the top face of the back box (half of
                ' 2B-A, or 0.506476 at the defaults). The π/2 turn about Y sends its extrusion to
                ' -Z and lays local Z along body X.
                centerTrans = New Vector(0, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount1transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                ' The profile is 3(A-B) wide in Y (0.123444 at the defaults) and 0.05M thick along
                ' body X.
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)

                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount1Box1") = myProjection
            End If
            '
            'Mount 1 Box 2
            '
            If (DimA.Value * 0.15 > 0) Then
                ' Box 2 is centred at Y = D/2 + (A-B), over the outer third of box 1's width, and
                ' starts at Z = A/2, which is A-B above box 1. Extruded 0.15A downward, it ends at
                ' 0.35A. Box 1 ends at the same height, since B - A/2 - (0.15A - (A-B)) = 0.35A.
                centerTrans = New Vector(0, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount1transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                ' The profile is A-B wide, one third of box 1's width, and 0.05M thick.
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount1Box2") = myProjection
            End If
            '
            'Mount 1 Box 3
            '
            If (DimA.Value * 0.15 > 0) Then
                ' Box 3 is box 2 mirrored about Y = D/2, centred at D/2 - (A-B) over the inner
                ' third. At D = 0.3048 the centres are 0.193548 for box 2 and 0.111252 for box 3,
                ' leaving box 1's middle third uncovered.
                centerTrans = New Vector(0, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount1transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount1Box3") = myProjection
            End If
            '
            'Mount 2 Box 1
            '
            centerTrans = New Vector(-DimM.Value * 0.05 / 2, -DimD.Value, 0)
            centerRot = New Vector(0, 0, 0)
            Mount2transform = GetTransformationMatrix(centerTrans, centerRot)
            ' The guard and sizes match mount 1 box 1. All four groups use identical part
            ' formulas, so a change to one group's formula must be repeated in the other three to
            ' keep them symmetric.
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount2transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)

                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount2Box1") = myProjection
            End If
            '
            'Mount 2 Box 2
            '
            If (DimA.Value * 0.15 > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount2transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount2Box2") = myProjection
            End If
            '
            'Mount 2 Box 3
            '
            If (DimA.Value * 0.15 > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount2transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount2Box3") = myProjection
            End If
            '
            'Mount 3 Box 1
            '
            centerTrans = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            ' Mount 3 differs from mount 1 only by a π turn about Y, which negates X and Z in the
            ' frames it combines with.
            centerRot = New Vector(0, Math.PI, 0)
            Mount3transform = GetTransformationMatrix(centerTrans, centerRot)
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount3transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)

                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount3Box1") = myProjection
            End If

            '
            'Mount 3 Box 2
            '
            If (DimA.Value * 0.15 > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount3transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount3Box2") = myProjection
            End If
            '
            'Mount 3 Box 3
            '
            If (DimA.Value * 0.15 > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount3transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount3Box3") = myProjection
            End If
            '
            'Mount 4 Box 1
            '
            centerTrans = New Vector(-DimM.Value * 0.05 / 2, -DimD.Value, 0)
            centerRot = New Vector(0, Math.PI, 0)
            Mount4transform = GetTransformationMatrix(centerTrans, centerRot)
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount4transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)

                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount4Box1") = myProjection
            End If
            '
            'Mount 4 Box 2
            '
            If (DimA.Value * 0.15 > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount4transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount4Box2") = myProjection
            End If
            '
            'Mount 4 Box 3
            '
            If (DimA.Value * 0.15 > 0) Then
                centerTrans = New Vector(0, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                centerRot = New Vector(0, Math.PI / 2, 0)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = Mount4transform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                pps.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimM.Value * 0.05 / 2, False))
                pps.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("Mount4Box3") = myProjection
            End If
            '
            'Side Mount Box 1
            '
            centerTrans = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            centerRot = New Vector(0, 0, 0)
            SideMounttransform = GetTransformationMatrix(centerTrans, centerRot)
            If (DimE.Value * 0.2 > 0) Then
                centerTrans = New Vector(0, -DimF.Value * 0.5, DimC.Value * 0.15)
                centerRot = New Vector(0, 0, Math.PI / 2)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = SideMounttransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                ' The profile is 0.05M by 0.1C. The turn about Z lays the 0.05M side along body X.
                pps.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.05 / 2, -(DimC.Value * 0.1) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.05 / 2, DimC.Value * 0.1 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.05) / 2, DimC.Value * 0.1 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimE.Value * 0.2, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("SideMountBox1") = myProjection
            End If

            'Side Mount Box 2
            If (DimE.Value * 0.2 > 0) Then
                ' Box 2 mirrors box 1: it sits at Y = +F/2 with a -π/2 turn, so it extrudes toward
                ' -Y.
                centerTrans = New Vector(0, DimF.Value * 0.5, DimC.Value * 0.15)
                centerRot = New Vector(0, 0, -Math.PI / 2)
                Parttransform = GetTransformationMatrix(centerTrans, centerRot)
                Parttransform = SideMounttransform * Parttransform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                pps = New Collection(Of Position)
                pps.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.05 / 2, -(DimC.Value * 0.1) / 2, False))
                pps.Add(New Position(0, DimM.Value * 0.05 / 2, DimC.Value * 0.1 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.05) / 2, DimC.Value * 0.1 / 2, False))
                pps.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                myProjection = New Projection3d(New LineString3d(pps), New Vector(1, 0, 0), DimE.Value * 0.2, True)
                myProjection.Transform(Parttransform)
                SimplePhysical.Outputs("SideMountBox2") = myProjection
            End If

        Catch ex As Exception
            ' The exception is rethrown unchanged with its original stack, so the caller sees the
            ' failure of whichever shape raised it.
            Throw
        End Try
    End Sub

    'Evaluate the whole assembly
    Public Overrides Sub EvaluateAssembly()
        ' Every assembly output goes through the same steps. An output the user deleted is
        ' skipped. One with no output yet is created. Otherwise it is re-evaluated unless the user
        ' controls its behaviour. Independent deletion is then allowed exactly when the user
        ' controls it. The datum point comes first, then ports 1 to 6, then the weight and
        ' centre-of-gravity hook.
        Try
            ' This cast must come first, because the port methods read _equipment. If Occurrence
            ' is not an Equipment, the cast fails here and no output is processed.
            Me._equipment = CType(Occurrence, Global.Ingr.SP3D.Equipment.Middle.Equipment)

            ' An output the user deleted is left alone, including its CanDeleteIndependently flag.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    ' CreateDatumPoint1 already evaluates the new datum, so no separate evaluate
                    ' call follows.
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' Re-evaluation runs only when the user has not taken over the output's
                    ' behaviour, so the user's edits are kept.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The flag is read after any creation, so a freshly created output is checked as
                ' well.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    ' Each create method builds its port and evaluates it once, so the port has a
                    ' location and normal before it is stored.
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    ' Recomputes the location and normal from the current inputs and the current
                    ' equipment matrix.
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            If Not CablePort4.HasBeenDeletedByUser Then
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                ElseIf Not IsBehaviorControlledByUser(CablePort4.Output) Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If

            If Not CablePort5.HasBeenDeletedByUser Then
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                ElseIf Not IsBehaviorControlledByUser(CablePort5.Output) Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If

            If Not CablePort6.HasBeenDeletedByUser Then
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                ElseIf Not IsBehaviorControlledByUser(CablePort6.Output) Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If

            ' Runs after every output has been processed and passes the occurrence to the
            ' ICustomWeightCG implementation.
            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            ' The exception is rethrown unchanged, as in ConstructOutputs.
            Throw
        End Try
    End Sub

#Region "Ports Implementation"
    'Create Cable port 1
    Private Function CreateCablePort1() As BusinessObject
        ' The port is built from the equipment's part number, a port index and the equipment. Each
        ' create method passes its own port number as the index, 1 to 6.
        Dim newCable As CablePort = New CablePort(Me._equipment.Part.PartNumber, 1, Me._equipment, False)
        newCable.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim result As BusinessObject = newCable
        ' Evaluating here gives the new port its placement type, location and normal before it is
        ' returned.
        Me.EvaluateCablePort1(result)
        Return result
    End Function

    'Evaluate Cable port 1
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' DirectCast fails for anything that is not a CablePort. EvaluateAssembly passes the
        ' CablePort1 output, which CreateCablePort1 fills with a CablePort.
        Dim currentPort As CablePort = DirectCast(businessObject, CablePort)
        ' The placement type is set on every evaluation, not only at creation.
        currentPort.PortConstraint.PortPlacementType = PortPlacementType.PerpendicularBackFace

        Dim Centertrans As Vector = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
        Dim Centerrot As Vector = New Vector(0, Math.PI / 2, 0)
        ' The local frame is combined with the equipment's current matrix, so the port follows the
        ' equipment when it moves. CType turns GetTransformationMatrix's result into a Matrix4X4
        ' for the product.
        Dim tempo As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(Centertrans, Centerrot), Matrix4X4)

        ' The location is the combined matrix's origin and the normal is its X axis. Before the
        ' equipment matrix applies, the π/2 turn about Y makes that axis (0, 0, -1).
        currentPort.Location = tempo.Origin
        currentPort.NormalVector = tempo.XAxis
    End Sub

    'Create Cable port 2
    Private Function CreateCablePort2() As BusinessObject
        Dim newCable As CablePort = New CablePort(Me._equipment.Part.PartNumber, 2, Me._equipment, False)
        newCable.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim result As BusinessObject = newCable
        Me.EvaluateCablePort2(result)
        Return result
    End Function

    'Evaluate Cable port 2
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim currentPort As CablePort = DirectCast(businessObject, CablePort)
        currentPort.PortConstraint.PortPlacementType = PortPlacementType.PerpendicularBackFace

        ' Port 2 differs from port 1 only in Z = -B/2, which is -0.52705 at the default B. Its
        ' normal is built the same way.
        Dim Centertrans As Vector = New Vector(-DimK.Value, -DimL.Value, -DimB.Value * 0.5)
        Dim Centerrot As Vector = New Vector(0, Math.PI / 2, 0)
        Dim tempo As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(Centertrans, Centerrot), Matrix4X4)
        currentPort.Location = tempo.Origin
        currentPort.NormalVector = tempo.XAxis
    End Sub

    'Create Cable port 3
    Private Function CreateCablePort3() As BusinessObject
        Dim newCable As CablePort = New CablePort(Me._equipment.Part.PartNumber, 3, Me._equipment, False)
        newCable.PortConstraint.ReferenceGeometry = Me.CablePort3.Output
        Dim result As BusinessObject = newCable
        Me.EvaluateCablePort3(result)
        Return result
    End Function

    'Evaluate Cable port 3
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim currentPort As CablePort = DirectCast(businessObject, CablePort)
        currentPort.PortConstraint.PortPlacementType = PortPlacementType.PerpendicularBackFace
        ' Port 3 uses Y = +L, conduit cylinder 3's frame.
        Dim Centertrans As Vector = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
        Dim Centerrot As Vector = New Vector(0, Math.PI / 2, 0)
        Dim tempo As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(Centertrans, Centerrot), Matrix4X4)
        currentPort.Location = tempo.Origin
        currentPort.NormalVector = tempo.XAxis
    End Sub

    'Create Cable port 4
    Private Function CreateCablePort4() As BusinessObject
        Dim newCable As CablePort = New CablePort(Me._equipment.Part.PartNumber, 4, Me._equipment, False)
        newCable.PortConstraint.ReferenceGeometry = Me.CablePort4.Output
        Dim result As BusinessObject = newCable
        Me.EvaluateCablePort4(result)
        Return result
    End Function

    'Evaluate Cable port 4
    Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
        Dim currentPort As CablePort = DirectCast(businessObject, CablePort)
        currentPort.PortConstraint.PortPlacementType = PortPlacementType.PerpendicularBackFace
        ' Port 4 is at Y = +L and Z = -B/2, with the same rotation as the other ports.
        Dim Centertrans As Vector = New Vector(-DimK.Value, DimL.Value, -DimB.Value * 0.5)
        Dim Centerrot As Vector = New Vector(0, Math.PI / 2, 0)
        Dim tempo As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(Centertrans, Centerrot), Matrix4X4)
        currentPort.Location = tempo.Origin
        currentPort.NormalVector = tempo.XAxis
    End Sub

    'Create Cable port 5
    Private Function CreateCablePort5() As BusinessObject
        Dim newCable As CablePort = New CablePort(Me._equipment.Part.PartNumber, 5, Me._equipment, False)
        newCable.PortConstraint.ReferenceGeometry = Me.CablePort5.Output
        Dim result As BusinessObject = newCable
        Me.EvaluateCablePort5(result)
        Return result
    End Function

    'Evaluate Cable port 5
    Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
        Dim currentPort As CablePort = DirectCast(businessObject, CablePort)
        currentPort.PortConstraint.PortPlacementType = PortPlacementType.PerpendicularBackFace
        ' Port 5 sits on the centre line at X = -K+V, conduit cylinder 2's frame, which is
        ' -0.051308 at the defaults.
        Dim Centertrans As Vector = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
        Dim Centerrot As Vector = New Vector(0, Math.PI / 2, 0)
        Dim tempo As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(Centertrans, Centerrot), Matrix4X4)
        currentPort.Location = tempo.Origin
        currentPort.NormalVector = tempo.XAxis
    End Sub

    'Create Cable port 6
    Private Function CreateCablePort6() As BusinessObject
        Dim newCable As CablePort = New CablePort(Me._equipment.Part.PartNumber, 6, Me._equipment, False)
        newCable.PortConstraint.ReferenceGeometry = Me.CablePort6.Output
        Dim result As BusinessObject = newCable
        Me.EvaluateCablePort6(result)
        Return result
    End Function

    'Evaluate Cable port 6
    Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
        Dim currentPort As CablePort = DirectCast(businessObject, CablePort)
        currentPort.PortConstraint.PortPlacementType = PortPlacementType.PerpendicularBackFace
        ' Port 6 has the same X and Y as port 5, with Z = -B/2.
        Dim Centertrans As Vector = New Vector(-DimK.Value + DimV.Value, 0, -DimB.Value * 0.5)
        Dim Centerrot As Vector = New Vector(0, Math.PI / 2, 0)
        Dim tempo As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(Centertrans, Centerrot), Matrix4X4)
        currentPort.Location = tempo.Origin
        currentPort.NormalVector = tempo.XAxis
    End Sub

    'Create DatumPoint1
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is created as a Maintenance-aspect datum shape named DatumPoint1, with no axis
        ' direction, at the local origin.
        Dim Centerpos As Position = New Position(0, 0, 0)
        Dim result As BusinessObject = CreateDatumShape("DatumPoint1", AspectID.Maintenance, AxisDirection.None, Centerpos, False)
        EvaluateDatumPoint1(result)
        Return result
    End Function

    'Evaluate DatumPoint1
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' DirectCast fails for anything that is not a GenericShape.
        Dim currentDatum As GenericShape = DirectCast(businessObject, GenericShape)
        Dim Centerpos As Position = New Position(0, 0, 0)
        ' Evaluation only pins the datum to the parent's origin. It reads no inputs, so changing
        ' the dimensions never moves it.
        SetChildPositonRelativeToParent(currentDatum, Centerpos)
    End Sub
#End Region

    '*********************
    'Offsets calculation
    '**********************
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns the arctangent in radians, between -π/2 and π/2.
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' This is the weight and centre-of-gravity hook of ICustomWeightCG. EvaluateAssembly calls it
    ''' last, with the occurrence, once all outputs have been processed.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
