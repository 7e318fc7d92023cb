' Builds the 3D symbol and connection points for an equipment item. ConstructOutputs sweeps
' rectangles, one trapezoid and several cylinders, all sized from the fifteen double inputs, into
' the Physical aspect. EvaluateAssembly creates or refreshes one datum shape and ten cable ports.
' Both paths place every part through GetTransformationMatrix, which turns a translation and three
' Euler angles into a 4x4 matrix. Every physical part except the two cover plates is also composed
' with a shared panel frame held in LastOffsetMatrix, while the ports are composed with the
' equipment's own matrix. A part whose size guard fails gets no output, so the set of outputs
' changes with the inputs.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
'''<summary>
'''Equipment Assembly Definition for an Equipment that is implemented with ports, aspects, geometric outputs created here. 
''' The characteristic points corresponding to the ports and also related custom properties are mapped in dispatcher.xml. 
''' These settings will enable the equipment to be placed in P&amp;ID applications
''' </summary>
<CacheOption(CType(4, CacheOptionType))>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class D2L_CD
    Inherits EquipmentAssemblyDefinition
    
    Implements ICustomWeightCG
    
    ''' <summary>
    ''' Holds the occurrence as an Equipment. It is assigned at the start of EvaluateAssembly, and
    ''' every port Create and Evaluate method reads its Part and Matrix from it, so those methods
    ''' depend on EvaluateAssembly having set it first.
    ''' </summary>
    Private _equipment As Equipment
    
    '- Define catalog parameters
    <InputCatalogPart(1)>  _
    Public InputCatalogPart As InputCatalogPart
    
    ''' <summary>
    ''' The first attribute argument sets the input order: the catalog part is 1 and the doubles run
    ''' from 2 to 16. The last argument is the default value. DimGenA1 adds depth to the inner
    ''' boxes, shifts the panel frame and most parts in depth, and sets the Y row of CablePort2,
    ''' CablePort7 and CablePort10.
    ''' </summary>
    <InputDouble(2, "DimGenA1", "A1", 0.1651)>  _
    Public DimGenA1 As InputDouble
    
    ''' <summary>
    ''' DimGenB1 is the full depth of the LowerBox, and divided by 1.5 (0.0475827) it is the depth
    ''' of the UpperBox. It appears in most depth offsets and sets the Y row of CablePort4,
    ''' CablePort6 and CablePort9.
    ''' </summary>
    <InputDouble(3, "DimGenB1", "B1", 0.071374)>  _
    Public DimGenB1 As InputDouble
    
    ''' <summary>
    ''' DimGenC1 affects only ports: it sets the Y row of CablePort1, CablePort3, CablePort5 and
    ''' CablePort8 as -(DimL_LU + DimGenC1), which is -0.141732 with the defaults.
    ''' </summary>
    <InputDouble(4, "DimGenC1", "C1", 0.118364)>  _
    Public DimGenC1 As InputDouble
    
    ''' <summary>
    ''' DimGenD1 is used only as the X offset of CablePort5 (+0.12954) and CablePort8 (-0.12954).
    ''' </summary>
    <InputDouble(5, "DimGenD1", "D1", 0.12954)>  _
    Public DimGenD1 As InputDouble
    
    ''' <summary>
    ''' DimGenE1 sets the bolt block profile height (2·DimGenE1 = 0.066548) and the hinge size and
    ''' guard (2.5·DimGenE1 = 0.083185). Its half is added into several depth sums, and CablePort2
    ''' and CablePort4 add it to their height.
    ''' </summary>
    <InputDouble(6, "DimGenE1", "E1", 0.033274)>  _
    Public DimGenE1 As InputDouble
    
    ''' <summary>
    ''' DimGenF1 is used only as the X offset of ports: +0.089154 for CablePort6 and CablePort7, and
    ''' -0.089154 for CablePort9 and CablePort10.
    ''' </summary>
    <InputDouble(7, "DimGenF1", "F1", 0.089154)>  _
    Public DimGenF1 As InputDouble
    
    ''' <summary>
    ''' DimH_LU raises the upper bolt blocks, hinges 3 and 4 and CablePort2 to CablePort4. It is
    ''' also subtracted, less DimPnlH, from the trapezoid length.
    ''' </summary>
    <InputDouble(8, "DimH_LU", "Panel Low to Upper Height", 0.328422)>  _
    Public DimH_LU As InputDouble
    
    ''' <summary>
    ''' DimH_LU2 anchors the top of the symbol. The UpperBox centre sits at DimH_LU2 - 2·DimH_U, and
    ''' the trapezoid's placement plus its length sums back to DimH_LU2.
    ''' </summary>
    <InputDouble(9, "DimH_LU2", "Panel Low to Upper Height2", 1.56845)>  _
    Public DimH_LU2 As InputDouble
    
    ''' <summary>
    ''' The UpperBox is three times DimH_U tall (0.4191 with the default). DimH_U also lifts bolt
    ''' blocks 5 and 6 and hinge 3 and shortens the trapezoid.
    ''' </summary>
    <InputDouble(10, "DimH_U", "Panel Upper Height", 0.1397)>  _
    Public DimH_U As InputDouble
    
    ''' <summary>
    ''' DimL_LU/8 is the cover plate thickness and also its guard. DimL_LU is the width of the lower
    ''' bolt blocks and, divided by 1.2, of the upper ones. Every port's Y offset starts at
    ''' -DimL_LU.
    ''' </summary>
    <InputDouble(11, "DimL_LU", "Panel Low to Upper Length", 0.023368)>  _
    Public DimL_LU As InputDouble
    
    ''' <summary>
    ''' DimPnlH gates all eight bolt blocks (DimPnlH/1.5 &gt; 0) and both terminals (DimPnlH/1.32
    ''' &gt; 0). It appears twice in the LowerBox height, and its half sets how far the inner boxes
    ''' are inset.
    ''' </summary>
    <InputDouble(12, "DimPnlH", "Panel Low Height", 0.14605)>  _
    Public DimPnlH As InputDouble
    
    ''' <summary>
    ''' DimPnlH2 plus 2·DimPnlH is the LowerBox height, 0.7493 + 0.2921 = 1.0414 with the defaults.
    ''' Half of that, 0.5207, is the panel frame's Z shift.
    ''' </summary>
    <InputDouble(13, "DimPnlH2", "Panel Low Height2", 0.7493)>  _
    Public DimPnlH2 As InputDouble
    
    ''' <summary>
    ''' The attribute names this input DimPlateDep while the field is DimPnlPltDep. It sets the Y
    ''' thickness of the cover plate profile, and a third of it (0.0127) lowers CablePort3.
    ''' </summary>
    <InputDouble(14, "DimPlateDep", "Panel Plate Depth", 0.0381)>  _
    Public DimPnlPltDep As InputDouble
    
    ''' <summary>
    ''' It sets the Z length of the cover plate profile. A fifth of it, -0.0762 with the default, is
    ''' the cover plates' Z offset.
    ''' </summary>
    <InputDouble(15, "DimPlateLen", "Panel Plate Length", 0.381)>  _
    Public DimPnlPltLen As InputDouble
    
    ''' <summary>
    ''' Every box width and cover offset uses 1.05·DimPnlW, which is 0.3968496 with the default. The
    ''' lower bolt blocks sit at ±DimPnlW/2 without that factor.
    ''' </summary>
    <InputDouble(16, "DimPnlW", "Panel Low Width", 0.377952)>  _
    Public DimPnlW As InputDouble
    
    '- Define output parameters
    <AssemblyOutput(1, "DatumPoint1")>  _
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>  _
    Public DatumPoint1 As AssemblyOutput
    
    ''' <summary>
    ''' Each cable port output has a Create and an Evaluate method named after it, and
    ''' EvaluateAssembly chooses between them. Every cable port output carries the same
    ''' IJNOZZLEORIENTATION status value.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort1 As AssemblyOutput
    
    ''' <summary>
    ''' Output indices follow attribute order, not port numbers: CablePort10 is output 3, ahead of
    ''' CablePort2, and its port index is still 10.
    ''' </summary>
    <AssemblyOutput(3, "CablePort10")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort10 As AssemblyOutput
    
    <AssemblyOutput(4, "CablePort2")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort2 As AssemblyOutput
    
    <AssemblyOutput(5, "CablePort3")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort3 As AssemblyOutput
    
    <AssemblyOutput(6, "CablePort4")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort4 As AssemblyOutput
    
    <AssemblyOutput(7, "CablePort5")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort5 As AssemblyOutput
    
    <AssemblyOutput(8, "CablePort6")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort6 As AssemblyOutput
    
    <AssemblyOutput(9, "CablePort7")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort7 As AssemblyOutput
    
    <AssemblyOutput(10, "CablePort8")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort8 As AssemblyOutput
    
    <AssemblyOutput(11, "CablePort9")>  _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>  _
    Public CablePort9 As AssemblyOutput
    
    ''' <summary>
    ''' ConstructOutputs stores every geometry part in this aspect under a string key such as
    ''' CoverPlate or LowerBox. The key, not the local variable, names the output.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))>  _
    Public SimplePhysical As AspectDefinition
    
    ''' <summary>
    ''' Converts Euler angles in radians into a unit quaternion and then into a 4x4 rigid transform,
    ''' with the translation in entries 12 to 14. The half-angle products below equal the rotation
    ''' Rz·Ry·Rx, the usual yaw-pitch-roll order. No return type is declared, so every caller casts
    ''' the result to Matrix4X4. Example: angles (0, 0, π) give the quaternion x, y, z, w = (0, 0,
    ''' 1, 0), and the diagonal becomes -1, -1, 1, which is a half turn about Z.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' Each angle is halved because a unit quaternion stores a rotation θ as sin(θ/2) and
        ' cos(θ/2).
        Dim sdy As Double = Math.Sin((eulerAngles.Y / 2))
        Dim cdy As Double = Math.Cos((eulerAngles.Y / 2))
        Dim sdz As Double = Math.Sin((eulerAngles.Z / 2))
        Dim cdz As Double = Math.Cos((eulerAngles.Z / 2))
        Dim sdx As Double = Math.Sin((eulerAngles.X / 2))
        Dim cdx As Double = Math.Cos((eulerAngles.X / 2))
        ' These two products are shared by qx and qw, so they are computed once.
        Dim cdycdz As Double = (cdy * cdz)
        Dim sdysdz As Double = (sdy * sdz)
        ' qx to qw are the product of the three single-axis quaternions. For zero angles they
        ' reduce to (0, 0, 0, 1), which yields the identity rotation.
        Dim qx As Double = ((sdx * cdycdz) _
                    - (cdx * sdysdz))
        Dim qy As Double = ((((cdx * sdy) _
                    * cdz) _
                    + ((sdx * cdy) _
                    * sdz)))
        Dim qz As Double = ((((cdx * cdy) _
                    * sdz) _
                    - ((sdx * sdy) _
                    * cdz)))
        Dim qw As Double = ((cdx * cdycdz) _
                    + (sdx * sdysdz))
        ' Entries 0–2, 4–6 and 8–10 receive the images of the local X, Y and Z axes. With the
        ' translation in 12–14, the storage is column by column, so entries 0–2 hold the rotated X
        ' direction.
        Dim TransformationMatrix As New Matrix4X4()
        ' The diagonal uses the w²+x²−y²−z² form. This equals 1−2(y²+z²) only for a unit
        ' quaternion, which the half-angle construction above always produces.
        TransformationMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        TransformationMatrix.SetIndexValue(1, (((2 * qx) _
                        * qy) _
                        + (2 * qw) _
                        * qz))
        TransformationMatrix.SetIndexValue(2, (((2 * qx) _
                        * qz) _
                        - (2 * qw) _
                        * qy))
        ' Entries 3, 7 and 11 are 0 and entry 15 is 1, so the matrix is affine and has no
        ' projective part.
        TransformationMatrix.SetIndexValue(3, 0)
        TransformationMatrix.SetIndexValue(4, (((2 * qx) _
                        * qy) _
                        - (2 * qw) _
                        * qz))
        TransformationMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        TransformationMatrix.SetIndexValue(6, (((2 * qy) _
                        * qz) _
                        + (2 * qw) _
                        * qx))
        TransformationMatrix.SetIndexValue(7, 0)
        TransformationMatrix.SetIndexValue(8, (((2 * qx) _
                        * qz) _
                        + (2 * qw) _
                        * qy))
        TransformationMatrix.SetIndexValue(9, (((2 * qy) _
                        * qz) _
                        - (2 * qw) _
                        * qx))
        TransformationMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        TransformationMatrix.SetIndexValue(11, 0)
        ' The local origin maps exactly to this translation whatever the angles are, which is why
        ' callers can read the placed point straight from the matrix origin.
        TransformationMatrix.SetIndexValue(12, translation.X)
        TransformationMatrix.SetIndexValue(13, translation.Y)
        TransformationMatrix.SetIndexValue(14, translation.Z)
        TransformationMatrix.SetIndexValue(15, 1)
        Return TransformationMatrix
    End Function
    
    '''<summary>
    '''Construct the output for Physical aspects information. Ensure that the outputs are created as independant outputs so that they
    ''' are not automatically deleted when the symbol is regenerated.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Each part is built at the origin, placed with its own matrix and stored under its key.
        ' Most parts are wrapped in a size guard so that a degenerate input skips that part
        ' instead of building zero-sized geometry.
        Try 
            ' One helper creates every cylinder and the trapezoid. The rectangular parts are built
            ' directly as Projection3d.
            Dim symbolHelper As SymbolGeometryHelper = New SymbolGeometryHelper
            ' oMatrix is reassigned for each part and holds that part's final placement just
            ' before Transform.
            Dim oMatrix As New Matrix4X4
            ' Holds the shared panel frame. It is computed once before the bolt blocks, and every
            ' later part is multiplied by it.
            Dim LastOffsetMatrix As New Matrix4X4
            Dim current As Collection(Of Position)
            Dim offset As Vector
            Dim eulerAngles As Vector
            Dim geomProjection As Geometry3d

            '---------------------------------------
            'Construction of the Output:
            '---------------------------------------
            'Covers
            If (DimL_LU.Value / 8 > 0) Then
                '------------------------------------------------------------------------
                'CoverPlate
                offset = New Vector(DimPnlW.Value * 1.05 / 6, -DimGenB1.Value - DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimPnlPltDep.Value / 2 - DimL_LU.Value / 2, -DimPnlPltLen.Value / 5)
                ' With the defaults, the first cover plate sits at X = 0.3968496/6 ≈ 0.0661, Y =
                ' -(B1 + A1 + 1.5·L_LU + E1/2 + plate depth/2) = -0.307213 and Z = -0.0762. The
                ' angles are zero, so the matrix is a pure translation, and the cover plates are
                ' not composed with the panel frame.
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                ' Resetting the helper's active matrix before each part keeps one part's placement
                ' from carrying into the next helper-built shape. The only placement comes from
                ' the explicit Transform call.
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The profile lies in the local YZ plane (X = 0) and is centred on the origin. It
                ' is DimPnlPltDep wide in Y and DimPnlPltLen long in Z, so the sweep along X gives
                ' a centred slab.
                current.Add(New Position(0, (-DimPnlPltDep.Value / 2), (-DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (DimPnlPltDep.Value / 2), (-DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (-DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                ' The fifth position repeats the first, so the line string closes the rectangle.
                ' Every rectangular profile in this method follows the same five-point pattern.
                current.Add(New Position(0, (-DimPnlPltDep.Value / 2), (-DimPnlPltLen.Value / 2), False))
                ' The slab is swept along +X by DimL_LU/8, which is 0.002921 with the default. The
                ' guard skips the part when that thickness is not positive.
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimL_LU.Value / 8), True)
                ' The geometry is built at the origin first and then moved in one step, which
                ' keeps the profile coordinates independent of the placement.
                geomProjection.Transform(oMatrix)
                ' Storing the geometry under a fixed key makes it a Physical output. When the
                ' guard fails, this key is simply not set on this pass.
                Me.SimplePhysical.Outputs("CoverPlate") = geomProjection
            End If

            'Covers
            If (DimL_LU.Value / 8 > 0) Then
                '------------------------------------------------------------------------
                'CoverPlate
                offset = New Vector(-(DimPnlW.Value * 1.05) / 6, -DimGenB1.Value - DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimPnlPltDep.Value / 2 - DimL_LU.Value / 2, -DimPnlPltLen.Value / 5)
                ' The second cover plate mirrors the first across X = 0: only the X offset is
                ' negated, and every size and other coordinate is the same.
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-DimPnlPltDep.Value / 2), (-DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (DimPnlPltDep.Value / 2), (-DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (-DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                current.Add(New Position(0, (-DimPnlPltDep.Value / 2), (-DimPnlPltLen.Value / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimL_LU.Value / 8), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("CoverPlate2") = geomProjection
            End If

            'top panelu
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            ' The angles (3π/2, π, 0) give the quaternion (0, -√2/2, -√2/2, 0). Local X maps to
            ' -X, local Y to +Z and local Z to +Y. Heights written along local Y in the later
            ' parts therefore end up along Z, and depths along local Z end up along Y.
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            ' The frame's translation is (0, -0.288163, -0.5207) with the defaults. The Z value is
            ' minus half the LowerBox height, and the Y value is minus A1 + 1.5·L_LU + E1/2 + B1.
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' In the panel frame, this first bolt block sits at X = DimPnlW/2 (0.188976),
                ' height DimPnlH (0.14605) and depth A1 + L_LU + E1/2 + B1 (0.276479).
                offset = New Vector(DimPnlW.Value / 2, DimPnlH.Value, DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimGenB1.Value)
                ' A half turn about Z reverses the +X sweep, so this block grows from +DimPnlW/2
                ' toward the centre, as the unrotated blocks at -DimPnlW/2 do. The turn also flips
                ' Y, which does not matter because the profile is symmetric in Y.
                eulerAngles = New Vector(0, 0, 3.141592653589793)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                ' The product carries the part's local placement into the shared panel frame. The
                ' operand order matters because matrix products do not commute.
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The profile is 2·DimGenE1 tall in Y (0.066548) and DimL_LU wide in Z (0.023368),
                ' centred on the origin.
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                ' The sweep length DimPnlH/1.5, about 0.09737, is the same quantity the guard
                ' tests. A non-positive DimPnlH therefore suppresses all eight bolt blocks
                ' together.
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' This is the same right-hand block raised by DimPnlH2, to DimPnlH + DimPnlH2 =
                ' 0.89535 with the defaults.
                offset = New Vector(DimPnlW.Value / 2, DimPnlH.Value + DimPnlH2.Value, DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimGenB1.Value)
                eulerAngles = New Vector(0, 0, 3.141592653589793)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement2") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' Left-hand counterpart at X = -DimPnlW/2. With zero angles it sweeps toward +X,
                ' into the panel.
                offset = New Vector(-DimPnlW.Value / 2, DimPnlH.Value + DimPnlH2.Value, DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimGenB1.Value)
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement3") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' The fourth lower block, on the left at height DimPnlH. It completes two rows, at
                ' DimPnlH and at DimPnlH + DimPnlH2.
                offset = New Vector(-DimPnlW.Value / 2, DimPnlH.Value, DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimGenB1.Value)
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (DimL_LU.Value / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-DimL_LU.Value / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement4") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' The upper blocks sit at X = ±(DimPnlH/1.5)/1.2, about ±0.08114. This unrotated
                ' one sweeps outward by 0.09737, so it spans about 0.0811 to 0.1785. Its height is
                ' DimH_LU + DimPnlH2 + DimPnlH + DimH_U = 1.363472. Its depth works out to B1 + A1
                ' + E1/2 + L_LU/12 = 0.2550583 because the DimL_LU terms largely cancel.
                offset = New Vector(DimPnlH.Value / 1.5 / 1.2, DimH_LU.Value + DimPnlH2.Value + DimPnlH.Value + DimH_U.Value, -(DimL_LU.Value / 1.2) / 2 + DimGenB1.Value + DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimL_LU.Value / 2 - DimL_LU.Value)
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The upper profiles are narrower in Z, DimL_LU/1.2 = 0.0194733, so the depth
                ' offset subtracts half of that width.
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement5") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' Mirror of the previous block: a negative X plus a half turn about Z, so it
                ' sweeps outward toward -X. The pair leaves a gap of about 0.1623 between their
                ' inner faces.
                offset = New Vector(-(DimPnlH.Value / 1.5) / 1.2, DimH_LU.Value + DimPnlH2.Value + DimPnlH.Value + DimH_U.Value, -(DimL_LU.Value / 1.2) / 2 + DimGenB1.Value + DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimL_LU.Value / 2 - DimL_LU.Value)
                eulerAngles = New Vector(0, 0, 3.141592653589793)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement6") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' Same as the previous block but without DimH_U in its height (1.223772). Blocks 7
                ' and 8 therefore form a second pair DimH_U below blocks 5 and 6.
                offset = New Vector(-(DimPnlH.Value / 1.5) / 1.2, DimH_LU.Value + DimPnlH2.Value + DimPnlH.Value, -(DimL_LU.Value / 1.2) / 2 + DimGenB1.Value + DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimL_LU.Value / 2 - DimL_LU.Value)
                eulerAngles = New Vector(0, 0, 3.141592653589793)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement7") = geomProjection
            End If

            'BoltPlacement
            If ((DimPnlH.Value / 1.5) > 0) Then
                ' Right-hand partner of block 7. It has zero angles, so it sweeps outward toward
                ' +X.
                offset = New Vector(DimPnlH.Value / 1.5 / 1.2, DimH_LU.Value + DimPnlH2.Value + DimPnlH.Value, -(DimL_LU.Value / 1.2) / 2 + DimGenB1.Value + DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2 + DimL_LU.Value / 2 - DimL_LU.Value)
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, ((DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), ((DimL_LU.Value / 1.2) / 2), False))
                current.Add(New Position(0, (-(DimGenE1.Value * 2) / 2), (-(DimL_LU.Value / 1.2) / 2), False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlH.Value / 1.5), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BoltPlacement8") = geomProjection
            End If

            'BoltPlacement
            Dim xisnot0 As Boolean = True
            ' The Y offset is DimH_LU2 minus the trapezoid's own length. With the defaults the
            ' length is 1.56845 − 0.182372 − 0.7493 − 0.4191 − 0.118745 = 0.098933, so Y =
            ' 1.469517, and placement plus length sums back to DimH_LU2. Z is B1/1.5 + L_LU/8 ≈
            ' 0.0505. No guard surrounds this part, so it is created on every call.
            offset = New Vector(0, -(DimH_LU2.Value - (DimH_LU.Value - DimPnlH.Value) - DimPnlH2.Value - DimH_U.Value * 3 - DimH_U.Value / 4 * 3.4) + DimH_LU2.Value, DimGenB1.Value / 1.5 + DimL_LU.Value / 8)
            ' A quarter turn about Z maps local X to +Y and local Y to -X before the panel frame
            ' is applied.
            eulerAngles = New Vector(0, 0, 1.5707963267948966)
            oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
            oMatrix = (LastOffsetMatrix * oMatrix)
            symbolHelper.SetActiveMatrix(New Matrix4X4)
            ' The two size pairs differ only in the first value, DimH_U·1.5 (0.20955) against
            ' DimH_U/1.5 (0.09313); the second value is DimL_LU/4 (0.005842) in both. The fifth
            ' size is the length computed above.
            geomProjection = symbolHelper.CreateTrapezoid(Me.OccurrenceConnection, (DimH_U.Value * 1.5), (DimL_LU.Value / 4), (DimH_U.Value / 1.5), (DimL_LU.Value / 4), DimH_LU2.Value - (DimH_LU.Value - DimPnlH.Value) - DimPnlH2.Value - DimH_U.Value * 3 - DimH_U.Value / 4 * 3.4, True)
            ' The sixteen values form a permutation matrix with exactly one 1 in each row and
            ' column. It only reorders the axes of the helper's output, with no scaling or
            ' translation, before the part's placement applies.
            geomProjection.Transform(oMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            Me.SimplePhysical.Outputs("BoltPlacement9") = geomProjection

            'Hinges
            If ((DimGenE1.Value * 2.5) > 0) Then
                '------------------------------------------------------------------------
                'Hinge
                offset = New Vector(DimL_LU.Value / 2 + DimPnlW.Value * 1.05 / 2, DimPnlH.Value - DimGenE1.Value * 2.5, DimGenB1.Value / 2)
                ' All four hinges sit at X = DimL_LU/2 + 1.05·DimPnlW/2 (0.2101088), just outside
                ' the box's right face at 0.1984248. This first hinge sits 2.5·DimGenE1 below
                ' DimPnlH, at 0.062865.
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                ' The cylinder is sized from DimL_LU/2 (0.011684) and 2.5·DimGenE1 (0.083185).
                ' Only the second size is tested by the guard.
                geomProjection = symbolHelper.CreateCylinder(Me.OccurrenceConnection, (DimL_LU.Value / 2), (DimGenE1.Value * 2.5))
                geomProjection.Transform(oMatrix)
                ' Each hinge key is stored exactly as written, so renaming a key renames that
                ' output.
                Me.SimplePhysical.Outputs("Hindge") = geomProjection
            End If

            'Hinges
            If ((DimGenE1.Value * 2.5) > 0) Then
                '------------------------------------------------------------------------
                'Hinge
                offset = New Vector(DimL_LU.Value / 2 + DimPnlW.Value * 1.05 / 2, DimPnlH.Value + DimPnlH2.Value, DimGenB1.Value / 2)
                ' The second hinge sits at DimPnlH + DimPnlH2 = 0.89535, the height of the upper
                ' lower-row bolt blocks.
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                geomProjection = symbolHelper.CreateCylinder(Me.OccurrenceConnection, (DimL_LU.Value / 2), (DimGenE1.Value * 2.5))
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Hindge2") = geomProjection
            End If

            'Hinges
            If ((DimGenE1.Value * 2.5) > 0) Then
                '------------------------------------------------------------------------
                'Hinge
                offset = New Vector(DimPnlW.Value * 1.05 / 2 + DimL_LU.Value / 2, DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value, DimGenB1.Value / 1.5 / 2)
                ' Hinges 3 and 4 use depth DimGenB1/1.5/2, the centre depth of the UpperBox. Hinge
                ' 3 sits at DimPnlH + DimPnlH2 + DimH_LU + DimH_U = 1.363472.
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                geomProjection = symbolHelper.CreateCylinder(Me.OccurrenceConnection, (DimL_LU.Value / 2), (DimGenE1.Value * 2.5))
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Hindge3") = geomProjection
            End If

            'Hinges
            If ((DimGenE1.Value * 2.5) > 0) Then
                '------------------------------------------------------------------------
                'Hinge
                offset = New Vector(DimPnlW.Value * 1.05 / 2 + DimL_LU.Value / 2, DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value - DimGenE1.Value * 2.5, DimGenB1.Value / 1.5 / 2)
                ' Hinge 4 sits one hinge length, 2.5·DimGenE1, below DimPnlH + DimPnlH2 + DimH_LU,
                ' at 1.140587.
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                geomProjection = symbolHelper.CreateCylinder(Me.OccurrenceConnection, (DimL_LU.Value / 2), (DimGenE1.Value * 2.5))
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Hindge4") = geomProjection
            End If

            'structureBox
            If ((DimPnlW.Value * 1.05) > 0) Then
                '------------------------------------------------------------------------
                'LowerBox itself
                offset = New Vector(-(DimPnlW.Value * 1.05) / 2, (DimPnlH2.Value + DimPnlH.Value * 2) / 2, DimGenB1.Value / 2)
                ' Each offset is half of the matching size, so the LowerBox spans X −0.1984 to
                ' 0.1984, Y 0 to 1.0414 and Z 0 to DimGenB1 in the panel frame.
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The profile is DimPnlH2 + 2·DimPnlH tall and DimGenB1 deep, centred on the
                ' origin before the offset moves it.
                current.Add(New Position(0, (-(DimPnlH2.Value + (DimPnlH.Value * 2)) / 2), (-DimGenB1.Value / 2), False))
                current.Add(New Position(0, ((DimPnlH2.Value + (DimPnlH.Value * 2)) / 2), (-DimGenB1.Value / 2), False))
                current.Add(New Position(0, ((DimPnlH2.Value + (DimPnlH.Value * 2)) / 2), (DimGenB1.Value / 2), False))
                current.Add(New Position(0, (-(DimPnlH2.Value + (DimPnlH.Value * 2)) / 2), (DimGenB1.Value / 2), False))
                current.Add(New Position(0, (-(DimPnlH2.Value + (DimPnlH.Value * 2)) / 2), (-DimGenB1.Value / 2), False))
                ' Sweeping by the full 1.05·DimPnlW from X = −width/2 centres the box on X = 0.
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlW.Value * 1.05), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("LowerBox") = geomProjection
            End If

            'structureBox
            If (DimPnlW.Value * 1.05 - DimPnlH.Value / 2 > 0) Then
                '------------------------------------------------------------------------
                'Bottom part of the LowerBox
                offset = New Vector(-(DimPnlW.Value * 1.05 - DimPnlH.Value / 2) / 2, (DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 2) / 2 + DimPnlH.Value / 4, (DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2) / 2 + DimGenB1.Value)
                ' This inner box shares the LowerBox centre height: (1.0414 − 0.073025)/2 +
                ' 0.0365125 = 0.5207. It is DimPnlH/2 shorter and narrower, so it is inset by
                ' DimPnlH/4 on each side. Its depth runs from DimGenB1 to DimGenB1 + A1 + L_LU +
                ' E1/2, directly behind the LowerBox.
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The depth of this profile is A1 + L_LU + E1/2, 0.205105 with the defaults. The
                ' same sum appears halved in the offset above.
                current.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 2) / 2, -(DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2) / 2, False))
                current.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 2) / 2, -(DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2) / 2, False))
                current.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 2) / 2, (DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2) / 2, False))
                current.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 2) / 2, (DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2) / 2, False))
                current.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 2) / 2, -(DimGenA1.Value + DimL_LU.Value + DimGenE1.Value / 2) / 2, False))
                ' The guard tests the same width that is swept, 1.05·DimPnlW − DimPnlH/2 =
                ' 0.3238246. A DimPnlH of 2.1·DimPnlW or more drops this part.
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), ((DimPnlW.Value * 1.05) - (DimPnlH.Value / 2)), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("LowerBox2") = geomProjection
            End If

            'Terminals
            If ((DimPnlH.Value / 1.32) > 0) Then
                ' The terminals sit at X = ±DimPnlH/2 (±0.073025) and height 2·DimPnlH + DimPnlH2
                ' − DimPnlH/4 = 1.0048875, which is DimPnlH/4 below the LowerBox top. Their depth
                ' is B1/1.5 + (A1 + E1)/2 = 0.1467697.
                offset = New Vector(DimPnlH.Value / 2, DimPnlH.Value + DimPnlH2.Value + DimPnlH.Value - DimPnlH.Value / 4, DimGenB1.Value / 1.5 + (DimGenA1.Value + DimGenE1.Value) / 2)
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                ' The cylinder is sized from DimPnlH/4 (0.0365125) and DimPnlH/1.32 (0.110644).
                ' The second size is the one the guard tests.
                geomProjection = symbolHelper.CreateCylinder(Me.OccurrenceConnection, DimPnlH.Value / 2 / 2, (DimPnlH.Value / 1.32))
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Terminal") = geomProjection
            End If

            'Terminals
            If ((DimPnlH.Value / 1.32) > 0) Then
                ' The second terminal mirrors the first across X = 0, with the same quarter turn.
                offset = New Vector(-DimPnlH.Value / 2, DimPnlH.Value + DimPnlH2.Value + DimPnlH.Value - DimPnlH.Value / 4, DimGenB1.Value / 1.5 + (DimGenA1.Value + DimGenE1.Value) / 2)
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                geomProjection = symbolHelper.CreateCylinder(Me.OccurrenceConnection, DimPnlH.Value / 2 / 2, (DimPnlH.Value / 1.32))
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Terminal2") = geomProjection
            End If

            'structureBox
            If ((DimPnlW.Value * 1.05) > 0) Then
                '------------------------------------------------------------------------
                'UpperBox itself
                offset = New Vector(-(DimPnlW.Value * 1.05) / 2, DimH_LU2.Value - DimH_U.Value * 3 / 2 - DimH_U.Value / 2, DimGenB1.Value / 1.5 / 2)
                ' Centred in X like the LowerBox. Its Y centre is DimH_LU2 − 2·DimH_U = 1.28905,
                ' and with a height of 3·DimH_U its top lands at DimH_LU2 − DimH_U/2 = 1.4986. Its
                ' depth runs from 0 to DimGenB1/1.5.
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The profile is 3·DimH_U tall (0.4191) and DimGenB1/1.5 deep (0.0475827).
                current.Add(New Position(0, (-(DimH_U.Value * 3) / 2), (-(DimGenB1.Value / 1.5) / 2), False))
                current.Add(New Position(0, ((DimH_U.Value * 3) / 2), (-(DimGenB1.Value / 1.5) / 2), False))
                current.Add(New Position(0, ((DimH_U.Value * 3) / 2), ((DimGenB1.Value / 1.5) / 2), False))
                current.Add(New Position(0, (-(DimH_U.Value * 3) / 2), ((DimGenB1.Value / 1.5) / 2), False))
                current.Add(New Position(0, (-(DimH_U.Value * 3) / 2), (-(DimGenB1.Value / 1.5) / 2), False))
                ' The UpperBox uses the same guard and sweep width as the LowerBox, so both boxes
                ' disappear together if 1.05·DimPnlW is not positive.
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), (DimPnlW.Value * 1.05), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("UpperBox") = geomProjection
            End If

            'structureBox
            If (DimPnlW.Value * 1.05 - DimPnlH.Value / 2 > 0) Then
                '------------------------------------------------------------------------
                'Bottom part of the UpperBox
                offset = New Vector(-(DimPnlW.Value * 1.05 - DimPnlH.Value / 2) / 2, DimH_LU2.Value - DimH_U.Value * 3 / 2 - DimH_U.Value / 2, DimGenB1.Value / 1.5 + (DimGenA1.Value + DimGenE1.Value) / 2)
                ' Same Y centre as the UpperBox, inset by DimPnlH/4 top and bottom and at each
                ' side. Its depth runs from DimGenB1/1.5 to DimGenB1/1.5 + A1 + E1 (0.0475827 to
                ' 0.2459567).
                eulerAngles = New Vector(0, 0, 0)
                oMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                oMatrix = (LastOffsetMatrix * oMatrix)
                symbolHelper.SetActiveMatrix(New Matrix4X4)
                current = New Collection(Of Position)
                ' The height 3·DimH_U − DimPnlH/2 is 0.346075 with the defaults. If DimPnlH
                ' reaches 6·DimH_U this profile collapses, yet only the width is guarded.
                current.Add(New Position(0, -(DimH_U.Value * 3 - DimPnlH.Value / 2) / 2, -(DimGenA1.Value + DimGenE1.Value) / 2, False))
                current.Add(New Position(0, (DimH_U.Value * 3 - DimPnlH.Value / 2) / 2, -(DimGenA1.Value + DimGenE1.Value) / 2, False))
                current.Add(New Position(0, (DimH_U.Value * 3 - DimPnlH.Value / 2) / 2, (DimGenA1.Value + DimGenE1.Value) / 2, False))
                current.Add(New Position(0, -(DimH_U.Value * 3 - DimPnlH.Value / 2) / 2, (DimGenA1.Value + DimGenE1.Value) / 2, False))
                current.Add(New Position(0, -(DimH_U.Value * 3 - DimPnlH.Value / 2) / 2, -(DimGenA1.Value + DimGenE1.Value) / 2, False))
                geomProjection = New Projection3d(New LineString3d(current), New Vector(1, 0, 0), ((DimPnlW.Value * 1.05) - (DimPnlH.Value / 2)), True)
                geomProjection.Transform(oMatrix)
                Me.SimplePhysical.Outputs("UpperBox2") = geomProjection
            End If
            
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
            
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
            
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
            
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
            
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
            
            offset = New Vector(0, -DimGenA1.Value - DimL_LU.Value - DimGenE1.Value / 2 - DimGenB1.Value - DimL_LU.Value / 2, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2)
            eulerAngles = New Vector(4.71238898038469, 3.141592653589793, 0)
            LastOffsetMatrix = CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
        Catch generatedExceptionName As Exception
            ' A bare Throw rethrows with the original stack trace, so a failure in any part ends
            ' construction and reaches the caller unchanged.
            Throw
        End Try
    End Sub
    
    ''' <summary>
    ''' Runs every output through the same three-way check. An output the user deleted is left
    ''' alone. A missing output is created, which also places it. An existing output is re-placed
    ''' from the current inputs unless the user controls its behaviour. Weight and centre of gravity
    ''' are handled last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try 
            ' This must come first, because every port Create and Evaluate method reads
            ' _equipment.
            _equipment = Occurrence
            ' A user-deleted output is not recreated, and its CanDeleteIndependently flag is left
            ' unchanged.
            If Not DatumPoint1.HasBeenDeletedByUser Then 
                ' Nothing means the output has never been made, so the Create method builds it and
                ' evaluates it once.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1
                ElseIf Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' User-controlled outputs keep their current state. Only the others follow
                    ' input changes.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output's
                ' behaviour. The flag is refreshed on every pass, so it tracks changes in that
                ' control.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            
            ' The cable ports repeat the datum pattern in attribute order, so CablePort10 is
            ' handled straight after CablePort1.
            If Not CablePort1.HasBeenDeletedByUser Then 
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If
            
            If Not CablePort10.HasBeenDeletedByUser Then 
                If CablePort10.Output Is Nothing Then
                    CablePort10.Output = CreateCablePort10
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort10.Output) Then
                    EvaluateCablePort10(CablePort10.Output)
                End If
                CablePort10.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort10.Output)
            End If
            
            If Not CablePort2.HasBeenDeletedByUser Then 
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort2.Output)
            End If
            
            If Not CablePort3.HasBeenDeletedByUser Then 
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort3.Output)
            End If
            
            If Not CablePort4.HasBeenDeletedByUser Then 
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort4.Output) Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                CablePort4.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort4.Output)
            End If
            
            If Not CablePort5.HasBeenDeletedByUser Then 
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort5.Output) Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                CablePort5.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort5.Output)
            End If
            
            If Not CablePort6.HasBeenDeletedByUser Then 
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort6.Output) Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                CablePort6.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort6.Output)
            End If
            
            If Not CablePort7.HasBeenDeletedByUser Then 
                If CablePort7.Output Is Nothing Then
                    CablePort7.Output = CreateCablePort7
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort7.Output) Then
                    EvaluateCablePort7(CablePort7.Output)
                End If
                CablePort7.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort7.Output)
            End If
            
            If Not CablePort8.HasBeenDeletedByUser Then 
                If CablePort8.Output Is Nothing Then
                    CablePort8.Output = CreateCablePort8
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort8.Output) Then
                    EvaluateCablePort8(CablePort8.Output)
                End If
                CablePort8.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort8.Output)
            End If
            
            If Not CablePort9.HasBeenDeletedByUser Then 
                If CablePort9.Output Is Nothing Then
                    CablePort9.Output = CreateCablePort9
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort9.Output) Then
                    EvaluateCablePort9(CablePort9.Output)
                End If
                CablePort9.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort9.Output)
            End If
            ' This call runs after every output exists. The class's own EvaluateWeightCG has an
            ' empty body, so no weight or centre of gravity is set here.
            EvaluateWeightCG(Me.Occurrence)
        Catch generatedUnusedException As Exception
            
            ' Rethrown as is, so a failure in any output stops the remaining outputs from being
            ' processed on this pass.
            Throw
            
        End Try
        
    End Sub
    
    '''<summary>
    '''Method for construction of CablePort1 Property
    '''</summary>
    Private Function CreateCablePort1() As BusinessObject
        
        ' The port takes the part number of the equipment's catalog part, index 1 and the
        ' equipment cast to ISystem. The index comes from the port's name, not its output
        ' position.
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 1, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort1.Output
        ' Assigning to the function name sets the return value. The next line passes that value,
        ' not a recursive call, to EvaluateCablePort1, so a new port is placed immediately.
        CreateCablePort1 = newPort
        EvaluateCablePort1(CreateCablePort1)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort1 Property
    '''</summary>
    Private Sub EvaluateCablePort1(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        ' Every cable port evaluation sets the same placement type value, 9, before it computes
        ' the location and normal.
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' Local offset from the equipment origin: X 0, Y −(DimL_LU + DimGenC1) = −0.141732,
            ' and Z 2·DimPnlH + DimPnlH2 − DimPnlH/1.45 = 0.940676 with the defaults.
            Dim offset As New Vector(0, (-DimL_LU.Value - DimGenC1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            ' A quarter turn about Y gives the quaternion (0, √2/2, 0, √2/2). Entry 0 becomes 0.5
            ' − 0.5 = 0 and entry 2 becomes −2·0.5 = −1, so local X, and therefore the port
            ' normal, points along the equipment's −Z.
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            ' Putting the equipment matrix first expresses the port in the equipment's placement,
            ' so a moved or rotated equipment item carries its ports with it on the next
            ' evaluation.
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            ' The location is the matrix origin, which is the local offset carried through the
            ' equipment placement.
            CType(port, DistributionPort).Location = transMatrix.Origin
            ' The normal is the matrix's X axis, the local X direction after both the port
            ' rotation and the equipment rotation.
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort10 Property
    '''</summary>
    Private Function CreateCablePort10() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 10, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort10.Output
        CreateCablePort10 = newPort
        ' Same return-value idiom as CablePort1: the new port is evaluated before it is returned.
        EvaluateCablePort10(CreateCablePort10)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort10 Property
    '''</summary>
    Private Sub EvaluateCablePort10(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' X −DimGenF1 (−0.089154) and Y −(DimL_LU + DimGenA1) (−0.188468). The Z value and the
            ' downward-facing rotation match CablePort1.
            Dim offset As New Vector((-DimGenF1.Value), (-DimL_LU.Value - DimGenA1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort2 Property
    '''</summary>
    Private Function CreateCablePort2() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 2, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort2.Output
        CreateCablePort2 = newPort
        EvaluateCablePort2(CreateCablePort2)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort2 Property
    '''</summary>
    Private Sub EvaluateCablePort2(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' X is half the inner box width, (1.05·DimPnlW − DimPnlH/2)/2 = 0.1619123. Z starts
            ' from −(DimPnlH2 + 2·DimPnlH)/2, the panel frame's Z shift, and then adds DimPnlH +
            ' DimPnlH2 + DimH_LU + DimH_U + DimGenE1, giving 0.876046.
            Dim offset As New Vector(((DimPnlW.Value*1.05 - DimPnlH.Value/2)/2), (-DimL_LU.Value - DimGenA1.Value), (-(DimPnlH2.Value + (DimPnlH.Value * 2))/2) + DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value + DimGenE1.Value)
                     
            ' Zero angles give the identity rotation (quaternion 0, 0, 0, 1), so this normal is
            ' the equipment's local +X, unlike the downward-facing ports.
            Dim eulerAngles As New Vector(0, 0, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort3 Property
    '''</summary>
    Private Function CreateCablePort3() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 3, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort3.Output
        CreateCablePort3 = newPort
        EvaluateCablePort3(CreateCablePort3)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort3 Property
    '''</summary>
    Private Sub EvaluateCablePort3(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' Same X as CablePort2. Y uses DimGenC1 (−0.141732), and Z subtracts DimPnlPltDep/3
            ' (0.0127) instead of adding DimGenE1, giving 0.830072.
            Dim offset As New Vector(((DimPnlW.Value*1.05 - DimPnlH.Value/2)/2), (-DimL_LU.Value - DimGenC1.Value), (-(DimPnlH2.Value + (DimPnlH.Value * 2))/2) + DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value - DimPnlPltDep.Value/3)
                     
            Dim eulerAngles As New Vector(0, 0, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort4 Property
    '''</summary>
    Private Function CreateCablePort4() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 4, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort4.Output
        CreateCablePort4 = newPort
        EvaluateCablePort4(CreateCablePort4)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort4 Property
    '''</summary>
    Private Sub EvaluateCablePort4(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' Same X and Z as CablePort2 (0.1619123, 0.876046). Y uses DimGenB1: −(0.023368 +
            ' 0.071374) = −0.094742.
            Dim offset As New Vector(((DimPnlW.Value*1.05 - DimPnlH.Value/2)/2), (-DimL_LU.Value - DimGenB1.Value), (-(DimPnlH2.Value + (DimPnlH.Value * 2))/2) + DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value + DimGenE1.Value)
                     
            Dim eulerAngles As New Vector(0, 0, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort5 Property
    '''</summary>
    Private Function CreateCablePort5() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 5, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort5.Output
        CreateCablePort5 = newPort
        EvaluateCablePort5(CreateCablePort5)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort5 Property
    '''</summary>
    Private Sub EvaluateCablePort5(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' The downward-facing ports form a grid at Z 0.940676. Their rows are Y −0.188468
            ' (DimGenA1), −0.141732 (DimGenC1) and −0.094742 (DimGenB1). This one sits at X
            ' +DimGenD1 = 0.12954 in the DimGenC1 row.
            Dim offset As New Vector(DimGenD1.Value, (-DimL_LU.Value - DimGenC1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort6 Property
    '''</summary>
    Private Function CreateCablePort6() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 6, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort6.Output
        CreateCablePort6 = newPort
        EvaluateCablePort6(CreateCablePort6)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort6 Property
    '''</summary>
    Private Sub EvaluateCablePort6(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' X +DimGenF1 (0.089154) in the DimGenB1 row (−0.094742).
            Dim offset As New Vector(DimGenF1.Value, (-DimL_LU.Value - DimGenB1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort7 Property
    '''</summary>
    Private Function CreateCablePort7() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 7, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort7.Output
        CreateCablePort7 = newPort
        EvaluateCablePort7(CreateCablePort7)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort7 Property
    '''</summary>
    Private Sub EvaluateCablePort7(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' X +DimGenF1 (0.089154) in the DimGenA1 row (−0.188468), mirroring CablePort10.
            Dim offset As New Vector(DimGenF1.Value, (-DimL_LU.Value - DimGenA1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort8 Property
    '''</summary>
    Private Function CreateCablePort8() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 8, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort8.Output
        CreateCablePort8 = newPort
        EvaluateCablePort8(CreateCablePort8)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort8 Property
    '''</summary>
    Private Sub EvaluateCablePort8(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' X −DimGenD1 (−0.12954) in the DimGenC1 row, mirroring CablePort5.
            Dim offset As New Vector((-DimGenD1.Value), (-DimL_LU.Value - DimGenC1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub    
    
    '''<summary>
    '''Method for construction of CablePort9 Property
    '''</summary>
    Private Function CreateCablePort9() As BusinessObject
        
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 9, _
            CType(_equipment, ISystem), False)
        CType(newPort, GenericPort).PortConstraint.ReferenceGeometry = CablePort9.Output
        CreateCablePort9 = newPort
        EvaluateCablePort9(CreateCablePort9)
        
    End Function
    
    '''<summary>
    '''Method for evaluation of CablePort9 Property
    '''</summary>
    Private Sub EvaluateCablePort9(ByVal outputObject As BusinessObject)
        
        Dim port As CablePort = CType(outputObject, CablePort)
        CType(port, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)
            
            ' X −DimGenF1 (−0.089154) in the DimGenB1 row, mirroring CablePort6.
            Dim offset As New Vector((-DimGenF1.Value), (-DimL_LU.Value - DimGenB1.Value), DimPnlH2.Value + DimPnlH.Value*2 - DimPnlH.Value/1.45)
                     
            Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
            Dim transMatrix As Matrix4X4 = _equipment.Matrix * CType(Me.GetTransformationMatrix(offset, eulerAngles), Matrix4X4)
                         
            CType(port, DistributionPort).Location = transMatrix.Origin
            CType(port, DistributionPort).NormalVector = transMatrix.XAxis
        
    End Sub     
    
    '''<summary>
    '''Method for construction of DatumPoint1 shape 
    '''</summary>
    Private Function CreateDatumPoint1() As BusinessObject
        'Set the local coordinates for the Datum shape relative to the root coordinate system of equipment. 
        Dim offset As Position = New Position(0, 0, 0)
        ' The datum shape is created at the local origin. The aspect and axis direction are passed
        ' as the raw enum values 256 and 0, and the final argument as False.
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), offset, False)
        CreateDatumPoint1 = datumShape
        ' The return value is set through the function name and evaluated at once, so a new datum
        ' is positioned before it is returned.
        EvaluateDatumPoint1(CreateDatumPoint1)
    End Function
        
    '''<summary>
    '''Method for evaluation of DatumPoint1 Property
    '''</summary>
    Private Sub EvaluateDatumPoint1(ByVal outputObject As BusinessObject)
        Dim datumShape As GenericShape = CType(outputObject, GenericShape)

        ' Every evaluation re-pins the datum to (0, 0, 0) relative to its parent, so it stays at
        ' the equipment origin whatever its earlier position was.
        Dim location As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumShape, location)
    End Sub
    
    '''<summary>
    '''ArcTan:
    '''  Determine arctan of d
    '''</summary>
    '''<param name="d"> double
    '''</param>
    '''<returns> double
    '''</returns>
    Private Function ArcTan(d As Double) As Double
        ' Math.Atan returns radians in the open range (−π/2, π/2); for d = 1 it gives π/4, about
        ' 0.7854.
        Return Math.Atan(d)
    End Function
    
    '''<summary>
    '''class to save inforamtion for pre-sorting of ports to determine their port index
    '''</summary>
    Private Class PipingPort
        
        '''<summary>
        '''end practice enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping End Practice' below
        ''' 0: 'ANSI'
        ''' 1: 'BS'
        ''' 2: 'DIN'
        ''' 3: 'ASME'
        '''</remarks>
        Public EndPractice As Long
        
        '''<summary>
        '''end preparation enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping End Preparation' below
        ''' 0: 'Face to Face'
        ''' 4: 'Flange'
        ''' 6: 'OCL'
        ''' 7: 'Large OCL'
        ''' 2: 'Hub'
        ''' 13: 'Other'
        ''' 1: 'Outside Thread'
        ''' 8: 'Outside Thread with Backup Ring'
        ''' 9: 'Roll Groove'
        ''' 10: 'Square Cut'
        ''' 12: 'Solder'
        ''' 3: 'Socketweld'
        ''' 11: 'Steam Coupling'
        ''' 14: 'Vanstone'
        '''</remarks>
        Public EndPreparation As Long
        
        '''<summary>
        '''end standard enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping End Standard' below
        ''' 17: 'F'
        ''' 33: 'ANSI-B16.9-B16.10'
        ''' 34: 'ANSI-B16.5'
        ''' 35: 'BS3799'
        ''' 36: 'ISO7-1'
        ''' 51: 'ISO 9-106.3-B16.28-ST'
        ''' 48: 'ANSI-B16.47-A'
        ''' 49: 'ANSI-B16.47-B'
        ''' 52: 'ISO 9-83-B16.5-ST'
        ''' 53: 'ISO 9-65-B16.5-ST'
        ''' 54: 'ISO 9-122-B16.5-ST'
        ''' 55: 'EN1092-1-665'
        ''' 56: 'EN1092-1-666'
        ''' 57: 'EN1092-1-667'
        ''' 58: 'EN1092-1-668'
        ''' 59: 'EN1092-1-670'
        ''' 60: 'EN1092-1-672'
        ''' 61: 'EN1092-1-551'
        ''' 18: 'G'
        ''' 19: 'J'
        ''' 20: 'JIC'
        ''' 21: 'M'
        ''' 69: 'GOST'
        ''' 70: 'NOST'
        ''' 37: 'NONE'
        ''' 22: 'N'
        ''' 71: 'ISO 14723'
        ''' 62: 'EN1092-1-671'
        ''' 63: 'EN1092-1-1532'
        ''' 64: 'EN1092-1-1092-1/B1'
        ''' 65: 'EN1092-1-1092-1/D'
        ''' 66: 'EN1092-1-1092-1/E'
        ''' 67: 'EN1092-1-1092-1/F'
        ''' 68: 'EN1092-1-1092-1/G'
        '''</remarks>
        Public EndStandard As Long
        
        '''<summary>
        '''Flange or Hub Outside Diameter
        '''</summary>
        Public FlangeOrHubOutsideDiameter As Double
        
        '''<summary>
        '''Flange or Hub Thickness
        '''</summary>
        Public FlangeOrHubThickness As Double
        
        '''<summary>
        '''Flange or Mechanical Groove Width
        '''</summary>
        Public FlangeOrMechanicalGrooveWidth As Double
        
        '''<summary>
        '''Flange Projection
        '''</summary>
        Public FlangeProjection As Double
        
        '''<summary>
        '''Flange Projection or Socket Offset
        '''</summary>
        Public FlangeProjectionOrSocketOffset As Double
        
        '''<summary>
        '''flow direction enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Flow Direction' below
        ''' 0: 'Forward'
        ''' 1: 'Reverse'
        ''' 2: 'Both'
        '''</remarks>
        Public FlowDirection As Long
        
        '''<summary>
        '''ID, e.g. CLIPP piping description ID
        '''</summary>
        Public ID As String
        
        '''<summary>
        '''Liner Thickness at Face of Flange
        '''</summary>
        Public LinerThicknessAtFaceOfFlange As Double
        
        '''<summary>
        '''Liner Thickness at Inside Diameter
        '''</summary>
        Public LinerThicknessAtInsideDiameter As Double
        
        '''<summary>
        '''NPD, e.g. 0.05 m
        '''</summary>
        Public NPD As Double
        
        '''<summary>
        '''NPD Units
        '''</summary>
        Public NPDUnitType As String
        
        '''<summary>
        '''Piping Inside Diameter
        '''</summary>
        Public PipingInsideDiameter As Double
        
        '''<summary>
        '''Piping Outside Diameter
        '''</summary>
        Public PipingOutsideDiameter As Double
        
        '''<summary>
        '''point basis enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Point Basis' below
        ''' 1: 'Piping Refline'
        ''' 2: 'Cap Centerline'
        ''' 3: 'Straight Thru Run'
        ''' 4: 'Refline'
        ''' 5: 'Centerline'
        ''' 6: 'Face of Flange'
        '''</remarks>
        Public PipingPointBasis As Long
        
        '''<summary>
        '''index positive (>=0) port index determined by this function, negative values from catalog
        '''</summary>
        Public PortIndex As Long
        
        '''<summary>
        '''pressure rating enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Pressure Rating' below
        '''</remarks>
        Public PressureRating As Long
        
        '''<summary>
        '''Raised Face or Socket Diameter
        '''</summary>
        Public RaisedFaceOrSocketDiameter As Double
        
        '''<summary>
        '''rating practice enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Rating Practice' below
        ''' 0: 'ANSI'
        ''' 1: 'BS'
        ''' 2: 'DIN'
        ''' 3: 'ASME'
        ''' 4: 'SPLIT_DIN'
        '''</remarks>
        Public RatingPractice As Long
        
        '''<summary>
        '''Piping Thickness
        '''</summary>
        Public ReinforcedWallThickness As Double
        
        '''<summary>
        '''side practice enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Schedule Practice' below
        ''' 0: 'ANSI'
        ''' 1: 'BS'
        ''' 2: 'DIN'
        ''' 3: 'ASME'
        '''</remarks>
        Public SchedulePractice As Long
        
        '''<summary>
        '''Piping Schedule Thickness
        '''</summary>
        Public ScheduleThickness As Long
        
        '''<summary>
        '''Seating Depth
        '''</summary>
        Public SeatingDepth As Double
        
        '''<summary>
        '''Seating or Groove or Socket Depth
        '''</summary>
        Public SeatingOrGrooveOrSocketDepth As Double
        
        '''<summary>
        '''termination class enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Termination Class' below
        ''' 0: 'Flanged'
        ''' 1: 'Threaded'
        ''' 2: 'Welded'
        ''' 5: 'Socket'
        ''' 3: 'Grooved'
        '''</remarks>
        Public TerminationClass As Long
        
        '''<summary>
        '''termination subclass enumeration
        '''</summary>
        '''<remarks>
        '''enumerated values of the list 'Piping Termination SubClass' below
        ''' 3: 'all'
        ''' 0: 'piping'
        ''' 1: 'tubing'
        ''' none
        '''</remarks>
        Public TerminationSubClass As Long
        
        '''<summary>
        '''Piping Wall Thickness
        '''</summary>
        Public WallThicknessOrGrooveSetback As Double
        
        '''<summary>
        '''The piping port struct is initalized by a piping port from reference data
        '''</summary>
        Public Sub New(pipePortDef As PipePortDef)
                        
            ' Every field is copied one to one from the reference-data port definition, except the
            ' two socket-only fields chosen below.
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only TerminationClass 5, listed above as Socket, keeps FlangeProjection and
            ' SeatingDepth. For any other class both are set to 0, while the combined fields are
            ' still copied as given. Example: a class-0 port with an offset of 0.01 stores
            ' FlangeProjectionOrSocketOffset 0.01 but FlangeProjection 0.
            If (pipePortDef.TerminationClass = 5) Then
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
            ' NPD is split into a numeric size and a units string, and the two must be read
            ' together for the size to mean anything.
            Me.NPD = pipePortDef.NPD.Size
            Me.NPDUnitType = pipePortDef.NPD.Units
            Me.PipingInsideDiameter = pipePortDef.PipingInsideDiameter
            Me.PipingOutsideDiameter = pipePortDef.PipingOutsideDiameter
            Me.PipingPointBasis = pipePortDef.PipingPointBasis
            ' The index is copied unchanged, so any sign convention in the definition is kept as
            ' is.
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

     
    #Region "ICustomWeightCG Members"

    ''' <summary>
    ''' Implements the ICustomWeightCG entry point, which EvaluateAssembly calls last with the
    ''' occurrence. The body has no statements, so this class computes no weight or centre of
    ''' gravity.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

    #End Region

End Class
