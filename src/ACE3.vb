' Defines a parametric equipment symbol: catalog dimension inputs feed two framework callbacks.
' ConstructOutputs builds extruded boxes, cylinders and one trapezoid into the Physical aspect.
' EvaluateAssembly creates or updates one datum point and three cable ports on the equipment
' occurrence. Every body is placed by a local translation and Euler rotation, which
' GetTransformationMatrix turns into a matrix; that matrix is then combined with a shared matrix,
' matAdd, as matAdd * matGeom. The port and datum routines read the _equipment field, which
' EvaluateAssembly assigns before calling them. Most bodies are guarded by their own size, so the
' set of output names varies with the inputs.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Common.Middle.Services

''' <summary>
''' The attribute arguments are plain integers cast to the framework's enum types. The class
''' declares variable outputs, which matches ConstructOutputs: there, each named body is written
''' only when its size guard passes.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(),
SymbolVersion("1.0.0.0")>
Public Class ACE3

Inherits EquipmentAssemblyDefinition
Implements ICustomWeightCG

'private field members to hold equipment.
Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

 'Equipment based on a generic catalog part
 <InputCatalogPart(1)>
 Public InputCatalogPart As InputCatalogPart
 '=================================================================================================
 '   Basic dimensions
 '=================================================================================================
 'BWD    = input; dimension:distance
 <InputDouble(2, "DimBWD", "Drive Bolt Width Distance", 0.381)>
 Public DimBWD As InputDouble  'Drive Bolt Width Distance in meters
 'DBD    = input; dimension:diameter
 <InputDouble(3, "DimDBD", "Drive Bolt Diameter", 0.0254)>
 Public DimDBD As InputDouble  'Drive Bolt Diameter in meters
 ''' <summary>
 ''' A second bolt diameter: half of it is the radius of the low-height bolt cylinder, while that
 ''' cylinder's length comes from DimDBD / 1.5. The defaults give radius 0.01905 and length 0.01693.
 ''' </summary>
 <InputDouble(4, "DimDBD2", "Drive Bolt Diameter2", 0.0381)>
 Public DimDBD2 As InputDouble  'Drive Bolt Diameter2 in meters
 ''' <summary>
 ''' Sets the Z spread of the four carriage bolts, each at plus or minus half of this value. Scaled
 ''' by 1.03, it is also the height of the two bolt-placement plates; the default 1.7272 gives
 ''' plates 1.779 tall.
 ''' </summary>
 <InputDouble(5, "DimDBHD", "Drive Bolt Height Distance", 1.7272)>
 Public DimDBHD As InputDouble  'Drive Bolt Height Distance in meters
 'DBHD2    = input; dimension:Height
 <InputDouble(6, "DimDBHD2", "Drive Bolt Height Distance2", 0.15621)>
 Public DimDBHD2 As InputDouble  'Drive Bolt Height Distance2 in meters
 'DF    = input; dimension:Diameter
 <InputDouble(7, "DimDF", "Drive Filter Diameter", 0.1524)>
 Public DimDF As InputDouble  'Drive Filter Diameter in meters
 'DFH    = input; dimension:Height
 <InputDouble(8, "DimDFH", "Drive Filter Height", 0.229616)>
 Public DimDFH As InputDouble  'Drive Filter Height in meters
 'DH    = input; dimension:Height
 <InputDouble(9, "DimDH", "Drive Height", 1.7018)>
 Public DimDH As InputDouble  'Drive Height in meters
 'DH2    = input; dimension:Height
 <InputDouble(10, "DimDH2", "Drive Height2", 1.79705)>
 Public DimDH2 As InputDouble  'Drive Height2 in meters
 'DL    = input; dimension:length
 <InputDouble(11, "DimDL", "Drive Length", 0.472186)>
 Public DimDL As InputDouble  'Drive Length in meters
 'DW    = input; dimension:Width
 <InputDouble(12, "DimDW", "Drive Width", 0.7493)>
 Public DimDW As InputDouble  'Drive Width in meters
 'GenA1    = input; dimension:length
 <InputDouble(13, "DimGenA1", "A1", 0.1651)>
 Public DimGenA1 As InputDouble  'Norminal Distance to the centerline of port A 1 in meters
 'GenB1    = input; dimension:length
 <InputDouble(14, "DimGenB1", "B1", 0.2667)>
 Public DimGenB1 As InputDouble  'Norminal Distance to the centerline of port B 1 in meters
 'GenC1    = input; dimension:length
 <InputDouble(15, "DimGenC1", "C1", 0.5715)>
 Public DimGenC1 As InputDouble  'Norminal Distance to the centerline of port C 1 in meters
 'GenD1    = input; dimension:length
 <InputDouble(16, "DimGenD1", "D1", 0.6731)>
 Public DimGenD1 As InputDouble  'Norminal Distance to the centerline of port D 1 in meters
 'PH2    = input; dimension:length
 <InputDouble(17, "DimPH2", "Drive Part Height Distance2", 0.397002)>
 Public DimPH2 As InputDouble  'Drive Part Height Distance2 in meters
 'PHD    = input; dimension:length
 <InputDouble(18, "DimPHD", "Drive Part Height Distance", 0.9906)>
 Public DimPHD As InputDouble  'Drive Part Height Distance in meters
 'PWD    = input; dimension:length
 <InputDouble(19, "DimPWD", "Drive Part Width Distance", 0.226314)>
 Public DimPWD As InputDouble  'Drive Part Width Distance in meters
 'PWD2    = input; dimension:length
 <InputDouble(20, "DimPWD2", "Drive Part Width Distance2", 0.127254)>
 Public DimPWD2 As InputDouble  'Drive Part Width Distance2 in meters
 '=================================================================================================
 '   Datum Point Definitions
 '=================================================================================================
 <AssemblyOutput(1, "DatumPoint1"),
 CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
 Public DatumPoint1 As AssemblyOutput
 '=================================================================================================
 '   Cable Port Definitions
 '=================================================================================================
 <AssemblyOutput(2, "CablePort1"),
 CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
 Public CablePort1 As AssemblyOutput
 ''' <summary>
 ''' Output indices run from 1 to 4 across the datum point and the three cable ports. Each cable
 ''' port output carries the same nozzle-orientation property setting.
 ''' </summary>
 <AssemblyOutput(3, "CablePort2"),
 CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
 Public CablePort2 As AssemblyOutput
 <AssemblyOutput(4, "CablePort3"),
 CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
 Public CablePort3 As AssemblyOutput
 '=================================================================================================
 '   Base Aspect Definitions
 '=================================================================================================
 <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
 Public SimplePhysical As AspectDefinition

 '''''''''''''''''''''''''''''''''''''''
 Public Sub New()
    MyBase.New()
 End Sub

 '''''''''''''''''''''''''''''''''''''''''''''''''''
 ' Used to translate and
 ' rotate objects detailed in a separate
 ' coordinate system to a position in the
 ' model coordinate system.
 Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

    ' The angle components are not read in X, Y, Z order: Y drives the A half-angles, Z the B
    ' half-angles and X the C half-angles. A caller's rotate vector is interpreted with this
    ' mapping, and all angles are in radians.
    Dim sinHalfA As Double = System.Math.Sin(eulerAngles.Y / 2)
    Dim cosHalfA As Double = System.Math.Cos(eulerAngles.Y / 2)
    Dim sinHalfB As Double = System.Math.Sin(eulerAngles.Z / 2)
    Dim cosHalfB As Double = System.Math.Cos(eulerAngles.Z / 2)
    Dim sinHalfC As Double = System.Math.Sin(eulerAngles.X / 2)
    Dim cosHalfC As Double = System.Math.Cos(eulerAngles.X / 2)
    ' These lines build the quaternion (w, x, y, z) from the three half-angle sine/cosine pairs.
    ' With every angle zero, the sines vanish and the cosines are 1, giving x = y = z = 0 and w =
    ' 1, which produces the identity rotation block below.
    Dim cosHalfACosHalfB As Double = (cosHalfA * cosHalfB)
    Dim sinHalfASinHalfB As Double = (sinHalfA * sinHalfB)
    Dim x As Double = ((sinHalfC * cosHalfACosHalfB) - (cosHalfC * sinHalfASinHalfB))
    Dim y As Double = (((cosHalfC * sinHalfA) * cosHalfB) + ((sinHalfC * cosHalfA) * sinHalfB))
    Dim z As Double = (((cosHalfC * cosHalfA) * sinHalfB) - ((sinHalfC * sinHalfA) * cosHalfB))
    Dim w As Double = ((cosHalfC * cosHalfACosHalfB) + (sinHalfC * sinHalfASinHalfB))
    ' Indices 0-2, 4-6 and 8-10 take the quaternion-to-rotation entries, and 3, 7 and 11 are zero.
    ' Indices 12-14 carry the translation and 15 is 1, so the offset sits in the last group of
    ' four.
    Dim returnedMatrix As Matrix4X4 = New Matrix4X4
    returnedMatrix.SetIndexValue(0,                  w * w + x * x - y * y - z * z)
    returnedMatrix.SetIndexValue(1,            2 * x * y          + 2 * w * z)
    returnedMatrix.SetIndexValue(2,            2 * x * z          - 2 * w * y)
    returnedMatrix.SetIndexValue(3,                           0)
    returnedMatrix.SetIndexValue(4,             2 * x  * y          - 2 * w * z)
    returnedMatrix.SetIndexValue(5,                  w * w - x * x + y * y - z * z)
    returnedMatrix.SetIndexValue(6,            2 * y  * z          + 2 * w * x)
    returnedMatrix.SetIndexValue(7,                           0)
    returnedMatrix.SetIndexValue(8,             2 * x  * z          + 2 * w * y)
    returnedMatrix.SetIndexValue(9,             2 * y  * z          - 2 * w * x)
    returnedMatrix.SetIndexValue(10,                  w * w - x * x - y * y + z * z)
    returnedMatrix.SetIndexValue(11,                           0)
    returnedMatrix.SetIndexValue(12,                  translation.X)
    returnedMatrix.SetIndexValue(13,                  translation.Y)
    returnedMatrix.SetIndexValue(14,                  translation.Z)
    returnedMatrix.SetIndexValue(15,                           1)
    ' The function has no As clause, so it returns an Object. The port routines convert the result
    ' with CType, while ConstructOutputs assigns it straight to a Matrix4X4 variable.
    Return returnedMatrix
 End Function

 '''''''''''''''''''''''''''''''''''''''''
 Protected Overrides Sub ConstructOutputs()
    ' The Catch block rethrows with a bare Throw, so the first failing body stops the whole
    ' construction and the framework receives the original exception and stack.
    Try
       'declare symbol geometry matrix
       Dim symGeomHlpr As New SymbolGeometryHelper
       ' matGeom is rebuilt for every body; matAdd is computed once and shared by all of them.
       Dim matGeom As Matrix4X4 = New Matrix4X4
       Dim matAdd As Matrix4X4 = New Matrix4X4
       Dim translate As Vector
       Dim rotate As Vector
       ' projection holds only the most recent shape; each one is stored in the aspect before the
       ' next overwrites the variable.
       Dim projection As Geometry3d

      translate = New Vector(0, 0, 0)
      ' Tracing GetTransformationMatrix with (pi, pi, 0): A = pi and C = pi give half-angle sines
      ' of 1 and cosines near 0, and B = 0. That yields x = y = w = 0 and z = -1. The rotation
      ' diagonal becomes -1, -1, 1 (up to rounding), a half turn about Z that flips the signs of
      ' local X and Y for every body below.
      rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
      matAdd = GetTransformationMatrix(translate, rotate)

' Drive Cabinet1st
  If (DimDW.Value / 1.15) - 0 > 0 Then
      ' The cabinet stack runs along local Y. This body spans Y from DL/32 to DL/1.5 + DL/16, and
      ' its centre is half its thickness, (DL/1.5 + DL/32)/2, plus DL/32. With DL = 0.472186, the
      ' thickness is 0.3295 and the centre is at 0.1795. X = -width/2 centres the +X extrusion on
      ' the origin.
      translate = New Vector(-(DimDW.Value / 1.15) / 2, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, 0)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      ' The rectangle lies in the local YZ plane at X = 0 and is closed by repeating its first
      ' point. The Projection3d below sweeps it along +X by the given length.
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      ' Height is DH/1.05 (1.6208 by default), shorter than Body2 and Body3, which use the full
      ' DH. The difference, DH/21, is split evenly above and below.
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 1.5 + DimDL.Value / 32) / 2, -(DimDH.Value / 1.05) / 2, False))
      lineStringPoints.Add(New Position(0, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2, -(DimDH.Value / 1.05) / 2, False))
      lineStringPoints.Add(New Position(0, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2, (DimDH.Value / 1.05) / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 1.5 + DimDL.Value / 32) / 2, (DimDH.Value / 1.05) / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 1.5 + DimDL.Value / 32) / 2, -(DimDH.Value / 1.05) / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimDW.Value / 1.15, True)
      projection.Transform(matGeom)
      ' Each output goes into the Physical aspect under its own name; every block below writes a
      ' different key.
      SimplePhysical.Outputs("Body") = projection
  End If
' Drive Cabinet2nd
  If (DimDW.Value) - 0 > 0 Then
      ' Body2 is a slab DL/12 thick (0.0393 by default) that starts where Body ends, at DL/1.5 +
      ' DL/16. Its centre is that start plus DL/24, written here as -DL/24 + ... + DL/12. It uses
      ' the full DW and DH, so it is DW - DW/1.15 wider and DH/21 taller than Body.
      translate = New Vector(-DimDW.Value / 2, -(DimDL.Value / 12) / 2 + DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 32 + DimDL.Value / 12, 0)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 12 / 2, -DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 12 / 2, DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 12) / 2, DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimDW.Value, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Body2") = projection
  End If
' Drive Cabinet3rd
  If (DimDW.Value) - 0 > 0 Then
      ' Body3 repeats Body2 one slab further along, since the last term doubles to DL/12 * 2. The
      ' stack then ends at DL/1.5 + DL/16 + DL/6 = 43·DL/48 (0.4230 by default), and later blocks
      ' reuse that end position.
      translate = New Vector(-DimDW.Value / 2, -(DimDL.Value / 12) / 2 + DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 32 + DimDL.Value / 12 * 2, 0)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 12 / 2, -DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 12 / 2, DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 12) / 2, DimDH.Value / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimDW.Value, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Body3") = projection
  End If

' Low Height Drive Bolt
  If (DimDBD.Value / 1.5) - 0 > 0 Then
      ' The low-height bolt sits just inside Body's far face (DL/1.5 + DL/16), pulled back by
      ' DBD/2.5 + DBD/7.5. Z = DH2/2.05 places it near the top of the stack.
      translate = New Vector(0, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 32 - DimDBD.Value / 2.5 - DimDBD.Value / 1.5 / 5, DimDH2.Value / 2.05)
      ' Only the Z component is nonzero (pi/2), so B = pi/4 gives w = z = 0.7071. Rotation entries
      ' 0 and 5 become 0 and entries 1 and 4 become 1 and -1, a quarter turn about Z.
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      ' Radius comes from DimDBD2 and length from DimDBD / 1.5, so the guard tests DimDBD rather
      ' than the radius input.
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD2.Value / 2, DimDBD.Value / 1.5)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Bolt") = projection
  End If
' M8 Carriage Bolt
  If (DimDL.Value / 20) - 0 > 0 Then
      ' Four carriage bolts sit at the corners (±BWD/2, ±DBHD/2) in X and Z. The order is this one
      ' at (-, -), then (+, +), (-, +) and (+, -). All share Y = -(DL/20)/5 = -DL/100, about
      ' -0.0047 by default.
      translate = New Vector(-DimBWD.Value / 2, -(DimDL.Value / 20) / 5, -DimDBHD.Value / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      ' Radius is DBD/2 and length is DL/20 (0.0127 and 0.0236 by default), so this guard fails
      ' only when DL is zero or negative.
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Bolt1") = projection
  End If
' M8 Carriage Bolt
  If (DimDL.Value / 20) - 0 > 0 Then
      ' Corner at (+BWD/2, +DBHD/2), diagonally opposite Bolt1.
      translate = New Vector(DimBWD.Value / 2, -(DimDL.Value / 20) / 5, DimDBHD.Value / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Bolt2") = projection
  End If
' M8 Carriage Bolt
  If (DimDL.Value / 20) - 0 > 0 Then
      ' Corner at (-BWD/2, +DBHD/2), above Bolt1 in Z.
      translate = New Vector(-DimBWD.Value / 2, -(DimDL.Value / 20) / 5, DimDBHD.Value / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Bolt3") = projection
  End If
' M8 Carriage Bolt
  If (DimDL.Value / 20) - 0 > 0 Then
      ' Corner at (+BWD/2, -DBHD/2), completing the four.
      translate = New Vector(DimBWD.Value / 2, -(DimDL.Value / 20) / 5, -DimDBHD.Value / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Bolt4") = projection
  End If
'Drive Bolt Placement
  If (DimDBHD2.Value / 2.2) - 0 > 0 Then
      ' Two plates fill the DL/32 band between Y = 0 and the start of Body. The profile is DL/32
      ' deep in Y, centred at DL/64, and DBHD·1.03 tall. Each plate is extruded by DBHD2/2.2
      ' (0.0710 by default). This one is centred on X = -BWD/2, in line with the left carriage
      ' bolts.
      translate = New Vector(-(DimDBHD2.Value / 2.2) / 2 - DimBWD.Value / 2, DimDL.Value / 32 / 2, 0)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 32) / 2, -(DimDBHD.Value * 1.03) / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 32 / 2, -(DimDBHD.Value * 1.03) / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 32 / 2, DimDBHD.Value * 1.03 / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 32) / 2, DimDBHD.Value * 1.03 / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 32) / 2, -(DimDBHD.Value * 1.03) / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimDBHD2.Value / 2.2, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("BoltPlacement") = projection
  End If
  If (DimDBHD2.Value / 2.2) - 0 > 0 Then
      ' This plate mirrors the previous one about X = 0, centred on X = +BWD/2 in line with the
      ' right carriage bolts.
      translate = New Vector(-(DimDBHD2.Value / 2.2) / 2 + DimBWD.Value / 2, DimDL.Value / 32 / 2, 0)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 32) / 2, -(DimDBHD.Value * 1.03) / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 32 / 2, -(DimDBHD.Value * 1.03) / 2, False))
      lineStringPoints.Add(New Position(0, DimDL.Value / 32 / 2, DimDBHD.Value * 1.03 / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 32) / 2, DimDBHD.Value * 1.03 / 2, False))
      lineStringPoints.Add(New Position(0, -(DimDL.Value / 32) / 2, -(DimDBHD.Value * 1.03) / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimDBHD2.Value / 2.2, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("BoltPlacement2") = projection
  End If
  ' Unlike the other shapes, this trapezoid has no size guard, so it is always created, even when
  ' DW or DBD is zero.
  If (True) Then
      '   Drive Bolt Placement 3
      '   Place Trapezoid
      translate = New Vector(0, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 32 - DimDBD.Value / 2.5 / 2, DimDH.Value / 1.05 / 2)
      ' The Y component is pi - 1.5·pi = -pi/2 and the Z component is pi/2, so both the A and B
      ' half-angles are nonzero in the quaternion for this shape.
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1 - Math.PI * 1.5, Math.PI * 0.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      ' The arguments are DW/3, DBD/2.5, DW/6, DBD/2.5 and PH2/4; the defaults give 0.2498,
      ' 0.01016, 0.1249, 0.01016 and 0.09925.
      projection = symGeomHlpr.CreateTrapezoid(OccurrenceConnection, DimDW.Value / 3, DimDBD.Value / 2.5, DimDW.Value / 6, DimDBD.Value / 2.5, DimPH2.Value / 4, True)
      ' The extra matrix has exactly one 1 in each of its first three groups of four and no
      ' translation. It therefore only permutes the trapezoid's axes when combined with matGeom;
      ' the True flag goes straight to the Matrix4X4 constructor.
      projection.Transform(matGeom * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
      SimplePhysical.Outputs("BoltPlacement3") = projection
  End If
' Drive Bolt Filter
  If (DimDFH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2) - 0 > 0 Then
      ' Three lower filter cylinders start on Body's bottom face (Z = -DH/1.05/2 = -0.8104 by
      ' default) at the middle of Body's Y span. They sit at X = 0 here and at ±1.2·DF (±0.1829 by
      ' default) in the next two blocks.
      translate = New Vector(0, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, -(DimDH.Value / 1.05) / 2)
      ' The Y component pi/2 gives A = pi/4, so w = y = 0.7071. Entries 2 and 8 become -1 and 1
      ' and entry 5 stays 1, a quarter turn about Y. The upper filters use -pi/2 instead.
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0.5, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      ' Length is DFH plus DH/42, where (DH - DH/1.05)/2 = DH/42 is the gap between Body's
      ' half-height and Body2's. The defaults give 0.2296 + 0.0405 = 0.2701.
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDF.Value / 2, DimDFH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Filter") = projection
  End If
  If (DimDFH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2) - 0 > 0 Then
      ' Same as the first lower filter, shifted +1.2·DF in X.
      translate = New Vector(DimDF.Value * 1.2, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, -(DimDH.Value / 1.05) / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0.5, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDF.Value / 2, DimDFH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Filter2") = projection
  End If
  If (DimDFH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2) - 0 > 0 Then
      ' Same as the first lower filter, shifted -1.2·DF in X.
      translate = New Vector(-DimDF.Value * 1.2, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, -(DimDH.Value / 1.05) / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0.5, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDF.Value / 2, DimDFH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Filter3") = projection
  End If
  ' The upper filter length is DH2 - DH + DH/42, which is 1.79705 - 1.7018 + 0.0405 = 0.1358 by
  ' default. The guard drops all three when DH2 falls short of DH by DH/42 or more.
  If (DimDH2.Value - DimDH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2) - 0 > 0 Then
      ' These filters start on Body's top face (Z = +DH/1.05/2) and use -pi/2 about Y, the reverse
      ' of the lower set.
      translate = New Vector(0, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, DimDH.Value / 1.05 / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0 - Math.PI * 0.5, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDF.Value / 2, DimDH2.Value - DimDH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Filter4") = projection
  End If
  If (DimDH2.Value - DimDH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2) - 0 > 0 Then
      ' Upper filter shifted +1.2·DF in X.
      translate = New Vector(DimDF.Value * 1.2, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, DimDH.Value / 1.05 / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0 - Math.PI * 0.5, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDF.Value / 2, DimDH2.Value - DimDH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Filter5") = projection
  End If
  If (DimDH2.Value - DimDH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2) - 0 > 0 Then
      ' Upper filter shifted -1.2·DF in X.
      translate = New Vector(-DimDF.Value * 1.2, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, DimDH.Value / 1.05 / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0 - Math.PI * 0.5, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDF.Value / 2, DimDH2.Value - DimDH.Value + (DimDH.Value - DimDH.Value / 1.05) / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Filter6") = projection
  End If
' Hinge Drive Cabinet
  If (DimDBHD2.Value / 2) - 0 > 0 Then
      ' Six hinge cylinders sit just outside Body2's +X side (X = DW/2 + DBD/2) at Y = DL/1.5 +
      ' DL/32 + DL/12 + DBD/2. Each has radius DBD/2 and length DBHD2/2 (0.0781 by default). This
      ' first one is near the top, at Z = -DBHD2/4 + DH/2 - DBHD2/2, which is 0.7337 by default.
      translate = New Vector(DimDW.Value / 2 + DimDBD.Value / 2, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + DimDBD.Value / 2, -(DimDBHD2.Value / 2) / 2 + DimDH.Value / 2 - DimDBHD2.Value / 2)
      ' The Y component 1.5·pi is a three-quarter turn about Y, shared by all six hinges.
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1.5 + Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDBHD2.Value / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Hinge") = projection
  End If
  If (DimDBHD2.Value / 2) - 0 > 0 Then
      ' Hinges 2 to 6 start near the bottom, at Z = -DBHD2/4 - DH/2 + DBHD2/2 (-0.8118 by
      ' default), and step upward.
      translate = New Vector(DimDW.Value / 2 + DimDBD.Value / 2, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + DimDBD.Value / 2, -(DimDBHD2.Value / 2) / 2 - DimDH.Value / 2 + DimDBHD2.Value / 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1.5 + Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDBHD2.Value / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Hinge2") = projection
  End If
  If (DimDBHD2.Value / 2) - 0 > 0 Then
      ' Adds 2·DBHD2 (0.3124 by default) to Hinge2's Z.
      translate = New Vector(DimDW.Value / 2 + DimDBD.Value / 2, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + DimDBD.Value / 2, -(DimDBHD2.Value / 2) / 2 - DimDH.Value / 2 + DimDBHD2.Value / 2 + DimDBHD2.Value * 2)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1.5 + Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDBHD2.Value / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Hinge3") = projection
  End If
  If (DimDBHD2.Value / 2) - 0 > 0 Then
      ' Adds 4·DBHD2 to Hinge2's Z.
      translate = New Vector(DimDW.Value / 2 + DimDBD.Value / 2, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + DimDBD.Value / 2, -(DimDBHD2.Value / 2) / 2 - DimDH.Value / 2 + DimDBHD2.Value / 2 + DimDBHD2.Value * 4)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1.5 + Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDBHD2.Value / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Hinge4") = projection
  End If
  If (DimDBHD2.Value / 2) - 0 > 0 Then
      ' Adds 6·DBHD2 to Hinge2's Z.
      translate = New Vector(DimDW.Value / 2 + DimDBD.Value / 2, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + DimDBD.Value / 2, -(DimDBHD2.Value / 2) / 2 - DimDH.Value / 2 + DimDBHD2.Value / 2 + DimDBHD2.Value * 6)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1.5 + Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDBHD2.Value / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Hinge5") = projection
  End If
  If (DimDBHD2.Value / 2) - 0 > 0 Then
      ' Adds 8·DBHD2, putting Hinge6 at 0.4378 by default.
      translate = New Vector(DimDW.Value / 2 + DimDBD.Value / 2, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + DimDBD.Value / 2, -(DimDBHD2.Value / 2) / 2 - DimDH.Value / 2 + DimDBHD2.Value / 2 + DimDBHD2.Value * 8)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 1.5 + Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDBHD2.Value / 2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Hinge6") = projection
  End If
' Operating Base Part
  If (DimPWD.Value / 4) - 0 > 0 Then
      ' The term DL - (DL/1.5 + DL/32) - DL/12*2 - DL/32 equals DL·(1 - 2/3 - 1/32 - 1/6 - 1/32) =
      ' 5·DL/48, which is 0.0492 by default. The Y here therefore simplifies to 43·DL/48 +
      ' 0.004233, so this plate, 0.004233 deep on each side, touches Body3's far face. X = PWD -
      ' PWD/10 and Z = -DH/2 + 1.05·PH2.
      translate = New Vector(DimPWD.Value - DimPWD.Value / 4 / 2.5, 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32), -DimDH.Value / 2 + DimPH2.Value * 1.05)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -0.004233333333333333, -(DimPWD2.Value / 1.5) / 2, False))
      lineStringPoints.Add(New Position(0, 0.004233333333333333, -(DimPWD2.Value / 1.5) / 2, False))
      lineStringPoints.Add(New Position(0, 0.004233333333333333, DimPWD2.Value / 1.5 / 2, False))
      lineStringPoints.Add(New Position(0, -0.004233333333333333, DimPWD2.Value / 1.5 / 2, False))
      lineStringPoints.Add(New Position(0, -0.004233333333333333, -(DimPWD2.Value / 1.5) / 2, False))
      ' The plate is extruded by PWD/4 (0.0566) across a profile PWD2/1.5 tall (0.0848).
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimPWD.Value / 4, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("OperatingBase") = projection
  End If
' Operating Handel
  If (DimGenA1.Value / 1.2) - 0 > 0 Then
      ' The 5·DL/48 and 43·DL/48 terms add back to DL, so Y simplifies to DL - 0.0254 + 0.004233 -
      ' A1/18, where A1/18 is the handle radius A1/16 scaled by 8/9. The default is 0.4722 -
      ' 0.0254 + 0.0042 - 0.0092 = 0.4418.
      translate = New Vector(DimPWD.Value, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 + 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) - DimGenA1.Value / 8 / 2.25, -DimDH.Value / 2 + DimPH2.Value)
      ' The Y rotation is given in degrees and converted to radians: 220·pi/180.
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 220 / 180, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      ' Radius is A1/16 and length is A1/1.2 (0.0103 and 0.1376 by default); the guard tests that
      ' length.
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, DimGenA1.Value / 8 / 2, DimGenA1.Value / 1.2)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("OperatingHandle") = projection
  End If
' Shroud Barrel
  If DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.008466666666666666 > 0 Then
      ' Both guard and length are 5·DL/48 - 0.008467 (0.0407 by default), so these three barrels
      ' disappear once DL drops to about 0.0813 or below. All three start at Y = DL, turn 1.5·pi
      ' about Z and use the fixed radius 0.016933. They differ only in X: PWD2, PWD2/1.5 and
      ' 1.35·PWD2.
      translate = New Vector(DimPWD2.Value, DimDL.Value, -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.18)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 1.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, 0.01693333333333333, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.008466666666666666)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Shroud") = projection
  End If
  If DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.008466666666666666 > 0 Then
      ' Same as Shroud, with X = PWD2/1.5.
      translate = New Vector(DimPWD2.Value / 1.5, DimDL.Value, -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.18)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 1.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, 0.01693333333333333, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.008466666666666666)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Shroud2") = projection
  End If
  If DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.008466666666666666 > 0 Then
      ' Same as Shroud, with X = 1.35·PWD2.
      translate = New Vector(DimPWD2.Value * 1.35, DimDL.Value, -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.18)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 1.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, 0.01693333333333333, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.008466666666666666)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Shroud3") = projection
  End If
  If DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 > 0 Then
      ' These shorter barrels have length 5·DL/48 - 0.0254 (0.0238 by default) and need DL above
      ' about 0.2438. Y simplifies to DL - 0.0254 + 0.008467 (0.4553 by default), and Z uses
      ' factor 1.11 instead of 1.18.
      translate = New Vector(DimPWD2.Value / 1.5, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 + 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.004233333333333333, -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.11)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 1.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, 0.01693333333333333, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Shroud4") = projection
  End If
  If DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 > 0 Then
      ' Same as Shroud4, with X = 1.35·PWD2.
      translate = New Vector(DimPWD2.Value * 1.35, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 + 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.004233333333333333, -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.11)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 1.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, 0.01693333333333333, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Shroud5") = projection
  End If
  If DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 > 0 Then
      ' Same as Shroud4, with X = PWD2.
      translate = New Vector(DimPWD2.Value, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254 + 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.004233333333333333, -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.11)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 1.5 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      projection = symGeomHlpr.CreateCylinder(OccurrenceConnection, 0.01693333333333333, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.0254)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Shroud6") = projection
  End If
  If (DimPWD.Value / 1.65) - 0 > 0 Then
      ' This plate sits at the same Y as the operating base (43·DL/48 + 0.004233). Its X offset is
      ' PWD2/0.9 - PWD/2.8 (0.0606 by default), and it is extruded PWD/1.65 along X over a profile
      ' PWD2/1.4 tall.
      translate = New Vector(-(DimPWD.Value / 1.4) / 2 + DimPWD2.Value / 0.9, 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32), -DimDH.Value / 2 + (DimPHD.Value - DimPH2.Value) * 1.145)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -0.004233333333333333, -(DimPWD2.Value / 1.4) / 2, False))
      lineStringPoints.Add(New Position(0, 0.004233333333333333, -(DimPWD2.Value / 1.4) / 2, False))
      lineStringPoints.Add(New Position(0, 0.004233333333333333, DimPWD2.Value / 1.4 / 2, False))
      lineStringPoints.Add(New Position(0, -0.004233333333333333, DimPWD2.Value / 1.4 / 2, False))
      lineStringPoints.Add(New Position(0, -0.004233333333333333, -(DimPWD2.Value / 1.4) / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimPWD.Value / 1.65, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("ShroudBase") = projection
  End If
' Window
  If (DimPWD2.Value / 2) - 0 > 0 Then
      ' The two 0.004233 terms cancel, leaving Y = 43·DL/48, Body3's far face. The profile is
      ' 0.0254 deep and straddles that face, at Z = -DH/2 + PHD.
      translate = New Vector(-DimPWD2.Value / 4 + DimPWD2.Value, 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) - 0.004233333333333333, -DimDH.Value / 2 + DimPHD.Value)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -0.0127, -(DimPWD.Value / 4) / 2, False))
      lineStringPoints.Add(New Position(0, 0.0127, -(DimPWD.Value / 4) / 2, False))
      lineStringPoints.Add(New Position(0, 0.0127, DimPWD.Value / 4 / 2, False))
      lineStringPoints.Add(New Position(0, -0.0127, DimPWD.Value / 4 / 2, False))
      lineStringPoints.Add(New Position(0, -0.0127, -(DimPWD.Value / 4) / 2, False))
      ' With the translation X of 0.75·PWD2, the PWD2/2 extrusion spans X from 0.75·PWD2 to
      ' 1.25·PWD2, centred on PWD2.
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimPWD2.Value / 2, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("Window") = projection
  End If
' Window Base
  If (DimPWD2.Value * 1.5) - 0 > 0 Then
      ' The window base is centred on X = PWD2 (start PWD2 - 0.75·PWD2, length 1.5·PWD2), at Y =
      ' 43·DL/48 + 0.008467. It is 0.0127 deep and PWD/1.5 tall, at the same Z as the window.
      translate = New Vector(DimPWD2.Value - DimPWD2.Value * 1.5 / 2, 0.004233333333333333 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.004233333333333333, -DimDH.Value / 2 + DimPHD.Value)
      rotate = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)
      matGeom = GetTransformationMatrix(translate, rotate)
      matGeom = matAdd * matGeom
      'Force creation of multiple geometry bodies so they can be named/mapped
      symGeomHlpr.SetActiveMatrix(New Matrix4X4())
      Dim lineStringPoints As Collection(Of Position) = New Collection(Of Position)()
      lineStringPoints.Add(New Position(0, -0.00635, -(DimPWD.Value / 1.5) / 2, False))
      lineStringPoints.Add(New Position(0, 0.00635, -(DimPWD.Value / 1.5) / 2, False))
      lineStringPoints.Add(New Position(0, 0.00635, DimPWD.Value / 1.5 / 2, False))
      lineStringPoints.Add(New Position(0, -0.00635, DimPWD.Value / 1.5 / 2, False))
      lineStringPoints.Add(New Position(0, -0.00635, -(DimPWD.Value / 1.5) / 2, False))
      projection = New Projection3d(New LineString3d(lineStringPoints), New Vector(1, 0, 0), DimPWD2.Value * 1.5, True)
      projection.Transform(matGeom)
      SimplePhysical.Outputs("WindowBase") = projection
  End If

  ' Place Cone
  translate = New Vector(0, 0, 0)
  rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
  matAdd = GetTransformationMatrix(translate, rotate)
  ' Place Cone1
  translate = New Vector(0, 0, 0)
  rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
  matAdd = GetTransformationMatrix(translate, rotate)
  ' Place Cone2
  translate = New Vector(0, 0, 0)
  rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
  matAdd = GetTransformationMatrix(translate, rotate)
  ' Place Nozzle 3
  translate = New Vector(0, 0, 0)
  rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
  matAdd = GetTransformationMatrix(translate, rotate)
  ' Place Nozzle 4
  translate = New Vector(0, 0, 0)
  rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
  matAdd = GetTransformationMatrix(translate, rotate)
  ' Place Nozzle 5
  translate = New Vector(0, 0, 0)
  rotate = New Vector(Math.PI * 1, Math.PI * 1, Math.PI * 1 - Math.PI * 1)
  matAdd = GetTransformationMatrix(translate, rotate)


  Catch ex As Exception
    ' A bare Throw rethrows the caught exception with its stack trace intact.
    Throw
  End Try

End Sub

'''''''''''''''''''''''''''''''''''''''''''
' Equipment Assemblies are multibody models.
' By default, the first object created is the equipment base.
' Subsequent objects follow a parent-child hierarchy to the base.
' The following illustration is of a typical hierarchy:
'          Base
'            +----->Child 1
'                  +----->Child 2
'                     +----->Child 3
' Child bodies can be positioned in two ways:
'  - Locally - Body 3's position is based on the LCS of Body 2 to which it is attached
'  - Globally - Body 3's position is based on the GCS, specifically the LCS in a "third-party"
'               coordinate system
'
'
Public Overrides Sub EvaluateAssembly()
  ' The steps run in a fixed order. _equipment is assigned first because the port routines read
  ' its Part and Matrix; the datum point and the three ports follow, and EvaluateWeightCG comes
  ' last.
  Try
    'retrieve the equipment object
    _equipment = CType(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

    'Only create datum points if they were not manually deleted
    If DatumPoint1.HasBeenDeletedByUser = False Then
          ' Create or Edit Datum Points
          If DatumPoint1.Output Is Nothing Then
              ' On the first evaluation, or once the output is empty, CreateDatumPoint1 builds the
              ' shape and positions it.
              DatumPoint1.Output = CreateDatumPoint1()
          Else
              'Also only evaluate datum points if they were not manually moved from the standard/default position
              If (Not Me.IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                  ' The point is re-placed at the origin only while the user has not taken control
                  ' of it, so manual moves survive re-evaluation.
                  EvaluateDatumPoint1(DatumPoint1.Output)
              End If
          End If
          'Flag whether the datum points were manually moved/rotated away from the standard/default position
          DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
      End If
    ' Create or Edit Cable Ports
    If Not CablePort1.HasBeenDeletedByUser Then
          ' Each port follows the datum-point pattern. It is skipped when the user deleted it and
          ' created when its Output is empty; otherwise it is re-evaluated unless the user now
          ' controls it.
          If CablePort1.Output Is Nothing Then
              CablePort1.Output = CreateCablePort1()
          Else
              If (Not Me.IsBehaviorControlledByUser(CablePort1.Output)) Then
                  EvaluateCablePort1(CablePort1.Output)
              End If
          End If
          ' CanDeleteIndependently mirrors whether the user controls the port's placement, and it
          ' is refreshed on every evaluation.
          CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
    End If
    If Not CablePort2.HasBeenDeletedByUser Then
          If CablePort2.Output Is Nothing Then
              CablePort2.Output = CreateCablePort2()
          Else
              If (Not Me.IsBehaviorControlledByUser(CablePort2.Output)) Then
                  ' The port is recomputed from the current inputs and equipment matrix only while
                  ' the user has not taken over its placement.
                  EvaluateCablePort2(CablePort2.Output)
              End If
          End If
          CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort2.Output)
    End If
    If Not CablePort3.HasBeenDeletedByUser Then
          If CablePort3.Output Is Nothing Then
              ' Port 3 is created the same way, with its own index and offsets.
              CablePort3.Output = CreateCablePort3()
          Else
              If (Not Me.IsBehaviorControlledByUser(CablePort3.Output)) Then
                  EvaluateCablePort3(CablePort3.Output)
              End If
          End If
          CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort3.Output)
    End If
      ' Place Weight and CG
      EvaluateWeightCG(Me.Occurrence)
  Catch ex As Exception
    Throw
  End Try
End Sub

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Creates the cable port 1
Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
  ' The port is identified by the equipment part's number and port index 1. Creation ends by
  ' calling EvaluateCablePort1, so a new port is placed at once through the same code that updates
  ' it later.
  Dim port1 As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
  port1.PortConstraint.ReferenceGeometry = CablePort1.Output
  Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = port1
  EvaluateCablePort1(businessObject)
  Return businessObject
End Function

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Computes the cable port 1 from the specified data
Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
  Dim port1 As CablePort = CType(businessObject, CablePort)
  ' Placement type is set from the numeric enum value 9 on every evaluation, not only at creation.
  port1.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

  'Determine the location of the port in the local coordinate system
  Dim translate As Vector = New Vector(DimDW.Value / 1.15 / 2, -DimGenB1.Value, -DimGenD1.Value)
  ' The offset is read in equipment axes. X = DW/1.15/2 is half of Body's extrusion width
  ' (0.3258), Y = -B1 and Z = -D1, giving (0.3258, -0.2667, -0.6731) by default. The zero rotation
  ' leaves the port's axes aligned with the equipment's.
  Dim rotate As Vector = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)

  'transform the location of the local coordinate system to the model coordinate system
  Dim matrix As Matrix4X4 = _equipment.Matrix  ' get the object's coordinate system
  ' The port matrix is the equipment matrix times this offset matrix. No matAdd half-turn enters
  ' here, so the offsets use the equipment's own axes, not the flipped axes used for the bodies.
  Dim matGeom As Matrix4X4 = CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
  matrix = matrix * matGeom
  ' Location is the combined matrix's origin and the normal is its X axis, so with zero rotation
  ' the port faces along the equipment's X axis.
  port1.Location = matrix.Origin
  port1.NormalVector = matrix.XAxis
End Sub

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Creates the cable port 2
Private Function CreateCablePort2() As Ingr.SP3D.Common.Middle.BusinessObject
  ' Same as port 1, with index 2.
  Dim port2 As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
  port2.PortConstraint.ReferenceGeometry = CablePort2.Output
  Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = port2
  EvaluateCablePort2(businessObject)
  Return businessObject
End Function

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Computes the cable port 2 from the specified data
Private Sub EvaluateCablePort2(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
  Dim port2 As CablePort = CType(businessObject, CablePort)
  port2.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

  'Determine the location of the port in the local coordinate system
  Dim translate As Vector = New Vector(DimDW.Value / 1.15 / 2, -DimGenA1.Value, -DimGenC1.Value)
  ' Port 2's offset is (DW/1.15/2, -A1, -C1), which is (0.3258, -0.1651, -0.5715) by default.
  Dim rotate As Vector = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)

  'transform the location of the local coordinate system to the model coordinate system
  Dim matrix As Matrix4X4 = _equipment.Matrix  ' get the object's coordinate system
  Dim matGeom As Matrix4X4 = CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
  ' Port 2 uses the same composition as port 1: equipment matrix times offset matrix, then origin
  ' and X axis.
  matrix = matrix * matGeom
  port2.Location = matrix.Origin
  port2.NormalVector = matrix.XAxis
End Sub

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Creates the cable port 3
Private Function CreateCablePort3() As Ingr.SP3D.Common.Middle.BusinessObject
  Dim port3 As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
  port3.PortConstraint.ReferenceGeometry = CablePort3.Output
  Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = port3
  EvaluateCablePort3(businessObject)
  Return businessObject
End Function

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Computes the cable port 3 from the specified data
Private Sub EvaluateCablePort3(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
  Dim port3 As CablePort = CType(businessObject, CablePort)
  port3.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

  'Determine the location of the port in the local coordinate system
  Dim translate As Vector = New Vector(DimDW.Value / 1.15 / 2, -DimGenA1.Value, -DimGenD1.Value)
  ' Port 3's offset is (DW/1.15/2, -A1, -D1), which is (0.3258, -0.1651, -0.6731) by default. It
  ' shares Y with port 2 and Z with port 1.
  Dim rotate As Vector = New Vector(Math.PI * 0 - Math.PI * 0, Math.PI * 0, Math.PI * 0 - Math.PI * 0 - Math.PI * 0)

  'transform the location of the local coordinate system to the model coordinate system
  Dim matrix As Matrix4X4 = _equipment.Matrix  ' get the object's coordinate system
  Dim matGeom As Matrix4X4 = CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
  ' The result goes into port 3's location and normal, exactly as for the other two ports.
  matrix = matrix * matGeom
  port3.Location = matrix.Origin
  port3.NormalVector = matrix.XAxis
End Sub

'''''''''''''''''''''''''''''''''''''''''''''''''''
' create datum point 1
Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
  'set the default position to enable point snaps
  Dim parentPosition As Position = New Position(0, 0, 0)
  ' The datum shape is named DatumPoint1 and created at the parent origin, with its aspect and
  ' axis direction given as numeric enum values. It is then evaluated, so creation and update
  ' share one placement step.
  Dim newDatumPoint1 As GenericShape = Me.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), parentPosition, False)
  Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = newDatumPoint1
  EvaluateDatumPoint1(businessObject)
  Return businessObject
End Function

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' evaluate datum point 1
Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
  Dim newDatumPoint1 As GenericShape = CType(businessObject, GenericShape)
  'Set the default position
  Dim parentPosition As Position = New Position(0, 0, 0)
  ' Each evaluation resets the shape to (0, 0, 0) relative to the equipment; EvaluateAssembly
  ' skips this once the user controls the point.
  Me.SetChildPositonRelativeToParent(newDatumPoint1, parentPosition)
End Sub

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Returns the arc tangent of d
Private Function ArcTan(d As Double) As Double
  ' Returns radians in the open range -pi/2 to pi/2; for d = 1, the result is pi/4, about 0.7854.
  Return System.Math.Atan(d)
End Function

'''''''''''''''''''''''''''''''
' Place Weight and CG
 Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

End Sub


  '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
  ' Construct the Piping Port helper object from the PipePortDef
  '   - Graphically makes sense to encompass the PipePortDef parameters in a structure
  Private Class PipingPort
      ''' <summary>
      ''' Plain public copies of PipePortDef values; the integer-valued definition fields are held
      ''' as Long.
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

      '''''''''''''''''''''''''''''''''''''''''''''''''''''''
      ' Construct the piping port helper object from the PipePortDef
      Public Sub New(ByVal pipePortDef As PipePortDef)
          ' Every value is copied one to one, except FlangeProjection and SeatingDepth, which
          ' depend on the termination class.
          EndPractice = pipePortDef.EndPractice
          EndPreparation = pipePortDef.EndPreparation
          EndStandard = pipePortDef.EndStandard
          FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
          FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
          FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
          FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
          'FlangeProjection is a function of the Termination Class only
          If (pipePortDef.TerminationClass = 5) Then
              ' FlangeProjection and SeatingDepth take the definition's values only when
              ' TerminationClass is 5; any other class leaves both at 0.
              ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are always copied
              ' unchanged.
              FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
              SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
          Else
              FlangeProjection = 0
              SeatingDepth = 0
          End If
          ' FlowDirection is converted with CInt before being stored in the Long field.
          FlowDirection = CInt(pipePortDef.FlowDirection)
          ID = pipePortDef.Id
          LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
          LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
          ' The NPD value is split into its numeric size and its units string, kept in two
          ' separate fields.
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

End Class
