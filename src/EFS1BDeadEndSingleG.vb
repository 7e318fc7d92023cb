' Builds an equipment assembly whose physical aspect is a set of extruded boxes and cylinders
' sized from thirteen dimension inputs, and which also keeps two child outputs: a datum shape at
' the origin and a cable port near one end. ConstructOutputs builds each solid in local
' coordinates, places it with a matrix from GetTransformationMatrix, and stores it under a fixed
' name in the SimplePhysical aspect. A shape is skipped when its size expression is not positive.
' EvaluateAssembly runs separately: it caches the occurrence in _equipment, creates or
' re-evaluates the datum and the port, then calls EvaluateWeightCG. Port placement reads
' _equipment, so it depends on EvaluateAssembly having set that field first.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services



''' <summary>
''' Equipment symbol definition. Inheriting EquipmentAssemblyDefinition supplies the
''' ConstructOutputs and EvaluateAssembly hooks overridden here, and the class implements
''' ICustomWeightCG. Inputs are bound by index 1 to 14 through the attribute on each public field,
''' and the two assembly outputs by index 1 and 2.
''' </summary>
<Ingr.SP3D.Common.Middle.CacheOptionAttribute(CType(4, Ingr.SP3D.Common.Middle.CacheOptionType)), _
Ingr.SP3D.Common.Middle.VariableOutputsAttribute(), _
Ingr.SP3D.Common.Middle.Services.SymbolVersionAttribute("1.0.0.0")> _
Public Class EFS1BDeadEndSingleG
  Inherits EquipmentAssemblyDefinition
  Implements ICustomWeightCG
  
  ''' <summary>
  ''' Holds the occurrence cast to Equipment, set at the start of EvaluateAssembly. CreateCablePort1
  ''' reads its Part.PartNumber and EvaluateCablePort1 its Matrix, so neither works before
  ''' EvaluateAssembly has run. ConstructOutputs does not use it.
  ''' </summary>
  Private _equipment As Equipment
  
  '''The input catalog part.
  <InputCatalogPartAttribute(1)> _
  Public InputCatalogPart As InputCatalogPart
  
  '''<param name="DimBoltDia">Bolt Diameter</param>
  <InputDoubleAttribute(2, "DimBoltDia", "Bolt Diameter", 0.00873125) _
>  _
  Public DimBoltDia As InputDouble
  
  '''<param name="DimBoltH">Bolt Horizontal Distance</param>
  <InputDoubleAttribute(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375) _
>  _
  Public DimBoltH As InputDouble
  
  '''<param name="DimBoltV">Bolt Vertical Distance</param>
  <InputDoubleAttribute(4, "DimBoltV", "Bolt Vertical Distance", 0.149225) _
>  _
  Public DimBoltV As InputDouble
  
  '''<param name="DimDep">Enclosure Depth</param>
  <InputDoubleAttribute(5, "DimDep", "Enclosure Depth", 0.0635) _
>  _
  Public DimDep As InputDouble
  
  '''<param name="DimHubD">Hub Diameter</param>
  <InputDoubleAttribute(6, "DimHubD", "Hub Diameter", 0.0127) _
>  _
  Public DimHubD As InputDouble
  
  '''<param name="DimHubDist">Hub Distance</param>
  <InputDoubleAttribute(7, "DimHubDist", "Hub Distance", 0.01905) _
>  _
  Public DimHubDist As InputDouble
  
  '''<param name="DimHubH">Hub Height</param>
  <InputDoubleAttribute(8, "DimHubH", "Hub Height", 0.0206375) _
>  _
  Public DimHubH As InputDouble
  
  '''<param name="DimInDep">Enclosure Inside Depth</param>
  <InputDoubleAttribute(9, "DimInDep", "Enclosure Inside Depth", 0.053975) _
>  _
  Public DimInDep As InputDouble
  
  '''<param name="DimLen">Enclosure Length</param>
  <InputDoubleAttribute(10, "DimLen", "Enclosure Length", 0.12938125) _
>  _
  Public DimLen As InputDouble
  
  '''<param name="DimMThk">Mount Thickness</param>
  <InputDoubleAttribute(11, "DimMThk", "Mount Thickness", 0.01190625) _
>  _
  Public DimMThk As InputDouble
  
  '''<param name="DimSThk">Surface Cover Thickness</param>
  <InputDoubleAttribute(12, "DimSThk", "Surface Cover Thickness", 0.06985) _
>  _
  Public DimSThk As InputDouble
  
  '''<param name="DimSW">Surface Cover Width</param>
  <InputDoubleAttribute(13, "DimSW", "Surface Cover Width", 0.0889) _
>  _
  Public DimSW As InputDouble
  
  '''<param name="DimWid">Enclosure Width</param>
  <InputDoubleAttribute(14, "DimWid", "Enclosure Width", 0.0889) _
>  _
  Public DimWid As InputDouble
  
  '''The datum shape at origin
  <AssemblyOutputAttribute(1, "DatumPoint1"), _
   Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagementAttribute("IJUADATUMSHAPE", CType(0, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> _
  Public DatumPoint1 As AssemblyOutput
  
  '''The cable port at the hub end
  <AssemblyOutputAttribute(2, "CablePort1"), _
   Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> _
  Public CablePort1 As AssemblyOutput
  
  ''' The physical aspect of the part.
  <AspectAttribute("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
  Public SimplePhysical As AspectDefinition
  
  ''' <summary>
  ''' Turns a translation and three rotation angles in radians into one placement matrix, via a
  ''' quaternion. Example with rotation (0, π, 0): yaw half-angle π/2 gives sinYaw 1 and cosYaw 0,
  ''' and the other sines are 0. So q1 = 1 and q0 = q2 = q3 = 0. Elements 0, 5 and 10 become −1, 1
  ''' and −1, a half turn about Y that maps x to −x and z to −z.
  ''' </summary>
  Private Function GetTransformationMatrix( _
              ByVal translation As Vector, _
              ByVal eulerAngles As Vector)
    ' Each angle is halved for the quaternion. The Y component is named yaw, Z pitch and X roll,
    ' so each vector component is the angle about that axis.
    Dim sinYaw As Double = System.Math.Sin(eulerAngles.Y / 2.0)
    Dim cosYaw As Double = System.Math.Cos(eulerAngles.Y / 2.0)
    Dim sinPitch As Double = System.Math.Sin(eulerAngles.Z / 2.0)
    Dim cosPitch As Double = System.Math.Cos(eulerAngles.Z / 2.0)
    Dim sinRoll As Double = System.Math.Sin(eulerAngles.X / 2.0)
    Dim cosRoll As Double = System.Math.Cos(eulerAngles.X / 2.0)
    
    Dim cosYawXcosPitch As Double = cosYaw * cosPitch
    Dim sinYawXsinPitch As Double = sinYaw * sinPitch
    ' q0 to q2 form the vector part and q3 the scalar part. For all-zero angles only q3 is 1, so
    ' the result is the identity rotation plus the translation. transformMatrixMount and
    ' transformSurfMatrix are built that way.
    Dim q0 As Double = (sinRoll * cosYawXcosPitch) - (cosRoll * sinYawXsinPitch)
    Dim q1 As Double = (cosRoll * sinYaw * cosPitch) + (sinRoll * cosYaw * sinPitch)
    Dim q2 As Double = (cosRoll * cosYaw * sinPitch) - (sinRoll * sinYaw * cosPitch)
    Dim q3 As Double = (cosRoll * cosYawXcosPitch) + (sinRoll * sinYawXsinPitch)
    
    Dim transformMatrix As New Matrix4X4()
    ' Elements 0–2, 4–6 and 8–10 receive the quaternion-to-rotation terms. With (0, π/2, 0), q1 =
    ' q3 = √2/2 gives element 2 = −1, element 8 = 1, and elements 0 and 10 = 0.
    transformMatrix.SetIndexValue(0, q3 * q3 + q0 * q0 - q1 * q1 - q2 * q2)
    transformMatrix.SetIndexValue(1, 2 * q0 * q1 + 2 * q3 * q2)
    transformMatrix.SetIndexValue(2, 2 * q0 * q2 - 2 * q3 * q1)
    transformMatrix.SetIndexValue(3, 0)
    
    transformMatrix.SetIndexValue(4, 2 * q0 * q1 - 2 * q3 * q2)
    transformMatrix.SetIndexValue(5, q3 * q3 - q0 * q0 + q1 * q1 - q2 * q2)
    transformMatrix.SetIndexValue(6, 2 * q1 * q2 + 2 * q3 * q0)
    transformMatrix.SetIndexValue(7, 0)
    
    transformMatrix.SetIndexValue(8, 2 * q0 * q2 + 2 * q3 * q1)
    transformMatrix.SetIndexValue(9, 2 * q1 * q2 - 2 * q3 * q0)
    transformMatrix.SetIndexValue(10, q3 * q3 - q0 * q0 - q1 * q1 + q2 * q2)
    transformMatrix.SetIndexValue(11, 0)
    
    ' The translation goes in elements 12 to 14, and element 15 is set to 1. A shape built at the
    ' local origin therefore lands at the given translation after its rotation.
    transformMatrix.SetIndexValue(12, translation.X)
    transformMatrix.SetIndexValue(13, translation.Y)
    transformMatrix.SetIndexValue(14, translation.Z)
    transformMatrix.SetIndexValue(15, 1)
    
    Return transformMatrix
  End Function
  
  
  ''' <summary>
  ''' Rebuilds every physical solid from the current input values. Each block follows the same
  ''' steps: guard on the shape's size, build a placement matrix, create the shape at the local
  ''' origin, Transform it, and assign it by name into SimplePhysical.Outputs. The blocks share only
  ''' the scratch variables, so each output depends only on its own block.
  ''' </summary>
  Protected Overrides Sub ConstructOutputs()
    Try
      Dim symbolGeometryHelper As New SymbolGeometryHelper()
      Dim operatorTransform As Matrix4X4
      Dim translationVector As Vector
      Dim rotationVector As Vector
      Dim geometry As Geometry3d
      
      Dim geomBoltMountHoles1 As Geometry3d
      Dim transformMatrixMount As New Matrix4X4()
      Dim boltConnectionMatrix As New Matrix4X4()
      Dim transformBoltMatrix As Matrix4X4
      
      Dim transformSurfMatrix As Matrix4X4
      Dim surfConnectionMatrix As New Matrix4X4()
      
      ' DimDep − (DimDep − DimInDep) reduces to DimInDep, so this guard and the extrusion depth
      ' are both just DimInDep. The shift of −(DimDep − DimInDep) plus the half turn about Y place
      ' the box between x = −(DimDep − DimInDep) and x = −DimDep. With the defaults that is
      ' −0.009525 to −0.0635.
      If ((DimDep.Value - (DimDep.Value - DimInDep.Value)) > 0) Then
        translationVector = New Vector(- (DimDep.Value - DimInDep.Value), 0, 0)
        rotationVector = New Vector(0, System.Math.PI, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        ' Gives the helper a freshly constructed active matrix before each shape, so placement
        ' comes from the explicit Transform call rather than from a previous block.
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        
        Dim blockProfilePoints As New Collection(Of Position)
        ' Rectangle in the local YZ plane, DimWid by DimLen, centred on the origin. The fifth
        ' point repeats the first so the outline is closed before it is projected along +X.
        blockProfilePoints.Add(New Position(0, - (DimWid.Value / 2), - (DimLen.Value / 2), False))
        blockProfilePoints.Add(New Position(0, DimWid.Value / 2, - (DimLen.Value / 2), False))
        blockProfilePoints.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - (DimWid.Value / 2), DimLen.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - (DimWid.Value / 2), - (DimLen.Value / 2), False))
        
        geometry = New Projection3d( _
          New LineString3d(blockProfilePoints), _
          New Vector(1, 0, 0), _
          DimDep.Value - (DimDep.Value - DimInDep.Value), _
          True)
        
        geometry.Transform(operatorTransform)
        SimplePhysical.Outputs("BodyBox1") = geometry
      End If
      
      ' Hub cylinder with radius 1.25 × DimHubD / 2 and length DimLen + DimHubH, moved to x =
      ' −DimHubDist and z = DimLen / 2 and given a quarter turn about Y. The defaults give radius
      ' 0.0079375 and length 0.15001875.
      If ((DimLen.Value + DimHubH.Value) > 0) Then
        translationVector = New Vector( - DimHubDist.Value, 0, DimLen.Value / 2)
        rotationVector = New Vector(0, System.Math.PI / 2, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        geometry = symbolGeometryHelper.CreateCylinder( _
          OccurrenceConnection, _
          DimHubD.Value * 1.25 / 2, _
          (DimLen.Value + DimHubH.Value))
        geometry.Transform(operatorTransform)
        SimplePhysical.Outputs("HubCylinder1") = geometry
      End If
      
      
      ' Zero translation and rotation yield the identity, so each product with
      ' transformMatrixMount below equals operatorTransform. Changing this one matrix would move
      ' both bolts and both mount boxes together.
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      
      ' Bolt1 and Bolt2 are cylinders of radius DimBoltDia / 2 and length DimMThk at diagonally
      ' opposite points: (0, DimBoltH, DimBoltV / 2) here and the negated y and z below. The
      ' defaults give y = ±0.0333375 and z = ±0.0746125. Both bolts are omitted when DimMThk is
      ' not positive.
      If (DimMThk.Value > 0) Then
        translationVector = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
        rotationVector = New Vector(0, System.Math.PI, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        transformBoltMatrix = transformMatrixMount * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        geometry = symbolGeometryHelper.CreateCylinder( _
          OccurrenceConnection, _
          DimBoltDia.Value / 2.0, _
          DimMThk.Value)
        geometry.Transform(transformBoltMatrix)
        SimplePhysical.Outputs("Bolt1") = geometry
      End If
      
      If (DimMThk.Value > 0) Then
        translationVector = New Vector(0, - DimBoltH.Value, - DimBoltV.Value / 2)
        rotationVector = New Vector(0, System.Math.PI, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        transformBoltMatrix = transformMatrixMount * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        geometry = symbolGeometryHelper.CreateCylinder( _
          OccurrenceConnection, _
          DimBoltDia.Value / 2.0, _
          DimMThk.Value)
        geometry.Transform(transformBoltMatrix)
        SimplePhysical.Outputs("Bolt2") = geometry
      End If
      
      ' The guard reduces to DimHubH > 0. A DimSW / 4 by DimMThk rectangle is extruded 1.25 ×
      ' DimHubH. It is centred at y = DimSW / 2 − DimSW / 8 = 3 × DimSW / 8 and at z = DimLen / 2
      ' + DimHubH. The defaults give width 0.022225, y = 0.0333375, z = 0.085328125 and depth
      ' 0.025796875.
      If ((DimHubH.Value * 1.25) > 0) Then
        translationVector = New Vector( - DimMThk.Value / 2, - (DimSW.Value / 8) + (DimSW.Value * 0.5), DimLen.Value / 2 + DimHubH.Value)
        rotationVector = New Vector(0, System.Math.PI / 2, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        transformBoltMatrix = transformMatrixMount * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        
        Dim blockProfilePoints As New Collection(Of Position)
        blockProfilePoints.Add(New Position(0, - ((DimSW.Value / 4) / 2), - DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, (DimSW.Value / 4) / 2, - DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, (DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - ((DimSW.Value / 4) / 2), DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - ((DimSW.Value / 4) / 2), - DimMThk.Value / 2, False))
        geometry = New Projection3d( _
          New LineString3d(blockProfilePoints), _
          New Vector(1, 0, 0), _
          DimHubH.Value * 1.25, _
          True)
        geometry.Transform(transformBoltMatrix)
        SimplePhysical.Outputs("MountBox1") = geometry
      End If
      
      ' Counterpart at the other end: z = −(DimLen / 2 + DimHubH) and a −π/2 turn about Y. Its
      ' full width is DimSW / 2 + 0.625 × DimHubD (0.0523875 with the defaults). It is centred at
      ' y = −DimSW / 4 + 1.25 × DimHubD / 4, which is −0.01825625.
      If ((DimHubH.Value * 1.25) > 0) Then
        translationVector = New Vector( - DimMThk.Value / 2, - (DimSW.Value / 4) + (DimHubD.Value * 1.25 / 4), - DimLen.Value / 2 - DimHubH.Value)
        rotationVector = New Vector(0, - System.Math.PI / 2, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        transformBoltMatrix = transformMatrixMount * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        
        Dim blockProfilePoints As New Collection(Of Position)
        blockProfilePoints.Add(New Position(0, - (((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2), - DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, ((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, - DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, ((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2, DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - (((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2), DimMThk.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - (((DimSW.Value / 2) + (DimHubD.Value * 1.25 / 2)) / 2), - DimMThk.Value / 2, False))
        geometry = New Projection3d( _
          New LineString3d(blockProfilePoints), _
          New Vector(1, 0, 0), _
          DimHubH.Value * 1.25, _
          True)
        geometry.Transform(transformBoltMatrix)
        SimplePhysical.Outputs("MountBox2") = geometry
      End If
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      ' Another identity matrix. The three surface-cover shapes are multiplied by it, so changing
      ' it would move them as a group.
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      ' DimSW by DimLen plate, 0.25 × DimSThk thick. The shift to x = −DimDep with a half turn
      ' about Y puts it just beyond the body's outer face, from −DimDep to −DimDep − 0.25 ×
      ' DimSThk. With the defaults that is −0.0635 to −0.0809625.
      If ((DimSThk.Value * 0.25) > 0) Then
        translationVector = New Vector( - DimDep.Value, 0, 0)
        rotationVector = New Vector(0, System.Math.PI, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        operatorTransform = transformSurfMatrix * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        
        Dim blockProfilePoints As New Collection(Of Position)
        blockProfilePoints.Add(New Position(0, - DimSW.Value / 2, - DimLen.Value / 2, False))
        blockProfilePoints.Add(New Position(0, DimSW.Value / 2, - DimLen.Value / 2, False))
        blockProfilePoints.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - DimSW.Value / 2, DimLen.Value / 2, False))
        blockProfilePoints.Add(New Position(0, - DimSW.Value / 2, - DimLen.Value / 2, False))
        geometry = New Projection3d( _
          New LineString3d(blockProfilePoints), _
          New Vector(1, 0, 0), _
          DimSThk.Value * 0.25, _
          True)
        geometry.Transform(operatorTransform)
        SimplePhysical.Outputs("SurfaceCoverBox1") = geometry
      End If
      
      ' Second plate at 70 % of the first plate's width and length. It starts where the first
      ' ends, so together they reach x = −DimDep − 0.5 × DimSThk, which is −0.098425 with the
      ' defaults.
      If ((DimSThk.Value * 0.25) > 0) Then
        translationVector = New Vector( - DimDep.Value - DimSThk.Value * 0.25, 0, 0)
        rotationVector = New Vector(0, System.Math.PI, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        operatorTransform = transformSurfMatrix * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        
        Dim blockProfilePoints As New Collection(Of Position)
        blockProfilePoints.Add(New Position(0, - (DimSW.Value * 0.7) / 2, - (DimLen.Value * 0.7) / 2, False))
        blockProfilePoints.Add(New Position(0, DimSW.Value * 0.7 / 2, - (DimLen.Value * 0.7) / 2, False))
        blockProfilePoints.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
        blockProfilePoints.Add(New Position(0, - (DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
        blockProfilePoints.Add(New Position(0, - (DimSW.Value * 0.7) / 2, - (DimLen.Value * 0.7) / 2, False))
        geometry = New Projection3d( _
          New LineString3d(blockProfilePoints), _
          New Vector(1, 0, 0), _
          DimSThk.Value * 0.25, _
          True)
        geometry.Transform(operatorTransform)
        SimplePhysical.Outputs("SurfaceCoverBox2") = geometry
      End If
      
      
      ' Cylinder of radius 0.1 × DimLen and length 0.5 × DimSThk, starting at the outer face of
      ' the second plate, x = −DimDep − 0.5 × DimSThk. The defaults give radius 0.012938125 and
      ' length 0.034925.
      If ((DimSThk.Value * 0.5) > 0) Then
        translationVector = New Vector( - DimDep.Value - DimSThk.Value * 0.5, 0, 0)
        rotationVector = New Vector(0, System.Math.PI, 0)
        operatorTransform = GetTransformationMatrix(translationVector, rotationVector)
        operatorTransform = transformSurfMatrix * operatorTransform
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
        geometry = symbolGeometryHelper.CreateCylinder( _
          OccurrenceConnection, _
          DimLen.Value * 0.2 / 2, _
          DimSThk.Value * 0.5)
        geometry.Transform(operatorTransform)
        SimplePhysical.Outputs("SurfaceCylinder1") = geometry
      End If
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformMatrixMount = GetTransformationMatrix(translationVector, rotationVector)
      translationVector = New Vector(0, 0, 0)
      rotationVector = New Vector(0, 0, 0)
      transformSurfMatrix = GetTransformationMatrix(translationVector, rotationVector)
      
      
      
    Catch ex As Exception
      ' A bare Throw rethrows the original exception with its stack trace, so a failure in any
      ' shape reaches the caller and the remaining shapes are not built.
      Throw
    End Try
  End Sub
  
  ''' <summary>
  ''' Keeps the datum shape and the cable port in step with the current inputs, then calls the
  ''' weight and centre-of-gravity hook.
  ''' </summary>
  Public Overrides Sub EvaluateAssembly()
    Try
      ' Must come first, because creating or evaluating the cable port reads _equipment.
      _equipment = CType(Occurrence, Equipment)
      ' Both outputs follow the same rule. An output the user deleted is left alone. A missing
      ' output is created. Otherwise it is re-evaluated from the inputs only while the user has
      ' not taken control of its behaviour. CanDeleteIndependently then mirrors that control flag,
      ' so an output can be deleted on its own only once the user controls it.
      If Not Me.DatumPoint1.HasBeenDeletedByUser Then
        If Me.DatumPoint1.Output Is Nothing Then
          Me.DatumPoint1.Output = CreateDatumPoint1()
        ElseIf Not Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
          Me.EvaluateDatumPoint1(Me.DatumPoint1.Output)
        End If
        Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
      End If
      
      If Not Me.CablePort1.HasBeenDeletedByUser Then
        If Me.CablePort1.Output Is Nothing Then
          Me.CablePort1.Output = CreateCablePort1()
        ElseIf Not Me.IsBehaviorControlledByUser(Me.CablePort1.Output) Then
          Me.EvaluateCablePort1(Me.CablePort1.Output)
        End If
        Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)
      End If
      
      ' Runs after both outputs are handled and receives Occurrence itself rather than the cached
      ' _equipment.
      EvaluateWeightCG(Occurrence)
    Catch ex As Exception
      Throw
    End Try
  End Sub
  
  '''Creates the cable port.
  Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
    ' The port takes the part number of the equipment's catalog part, index 1, and the equipment
    ' as its parent. It is evaluated once before being returned, so a new port is placed at once
    ' rather than on the next evaluation.
    Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
    port.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
    Dim businessObject As BusinessObject = port
    EvaluateCablePort1(businessObject)
    Return businessObject
  End Function
  
  '''Evaluates the cable port.
  Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
    ' Places the port from the current inputs. Port placement type 9 is set on each call, not only
    ' on creation.
    Dim port As CablePort = CType(businessObject, CablePort)
    port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    Dim translationVector As Vector
    Dim rotationVector As Vector
    ' With the defaults, x = −0.01905 and z = −(0.12938125 + 0.041275) / 2 = −0.085328125, which
    ' equals −(DimLen / 2 + DimHubH).
    translationVector = New Vector( - DimHubDist.Value, 0, (-DimLen.Value - (2 * DimHubH.Value)) / 2)
    rotationVector = New Vector(0, System.Math.PI / 2, 0)
    Dim transformMatrix As Matrix4X4
    ' Multiplying by _equipment.Matrix carries the local placement into the equipment's position
    ' and orientation, so the port moves with the equipment. The quarter turn about Y alone gives
    ' rotation elements 0 to 2 of (0, 0, −1). The origin becomes the port location and the X axis
    ' becomes its normal.
    transformMatrix = _equipment.Matrix * GetTransformationMatrix(translationVector, rotationVector)
    port.Location = transformMatrix.Origin
    port.NormalVector = transformMatrix.XAxis
  End Sub
  
  ''' <summary>
  ''' Creates the datum shape named DatumPoint1 at the local origin. It is evaluated once before
  ''' being returned, so a new shape is positioned immediately.
  ''' </summary>
  Private Function CreateDatumPoint1() As BusinessObject
    Dim Location As Position = New Position(0, 0, 0)
    Dim CreatedGenericShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, Ingr.SP3D.Common.Middle.AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), Location, False)
    Dim businessObject As BusinessObject = CreatedGenericShape
    EvaluateDatumPoint1(businessObject)
    Return businessObject
  End Function
  
  ''' <summary>
  ''' Re-anchors the shape at the parent's origin on every evaluation. EvaluateAssembly skips this
  ''' once the user controls the shape's behaviour, so a user's placement is then kept.
  ''' </summary>
  Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
    Dim CreatedGenericShape As GenericShape = CType(businessObject, GenericShape)
    
    Dim Location As Position = New Position(0, 0, 0)
    SetChildPositonRelativeToParent(CreatedGenericShape, Location)
  End Sub
  
  ''' <summary>
  ''' Thin wrapper over Math.Atan. The result is in radians, within the open range (−π/2, π/2).
  ''' </summary>
  Private Function ArcTan(ByVal d As Double) As Double
    Return System.Math.Atan(d)
  End Function
  
  ''' <summary>
  ''' ICustomWeightCG entry point. EvaluateAssembly calls it last, after both outputs have been
  ''' created or re-evaluated.
  ''' </summary>
  Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
  End Sub
  
  ''' <summary>
  ''' Flat snapshot of a PipePortDef's end, size, rating and geometry values, copied in the
  ''' constructor. Nothing in the class updates the fields later, so they reflect the definition
  ''' only as it was at construction.
  ''' </summary>
  Private Class PipingPort
    
    Public EndPractice As Long
    
    Public EndPreparation As Long
    
    Public EndStandard As Long
    
    Public FlangeOrHubOutsideDiameter As Double
    
    Public FlangeOrHubThickness As Double
    
    Public FlangeOrMechanicalGrooveWidth As Double
    
    ''' <summary>
    ''' Set from FlangeProjectionOrSocketOffset only when TerminationClass is 5 and zero otherwise,
    ''' while FlangeProjectionOrSocketOffset itself is always copied.
    ''' </summary>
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
    
    ''' <summary>
    ''' Set from SeatingOrGrooveOrSocketDepth only when TerminationClass is 5 and zero otherwise,
    ''' while SeatingOrGrooveOrSocketDepth itself is always copied.
    ''' </summary>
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
      ' Both conditional fields read the same sources as the always-copied combined fields. For
      ' any other termination class the pair reads 0.0, but the raw values stay available in the
      ' combined fields.
      If pipePortDef.TerminationClass = 5 Then
        FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
        SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
      Else
        FlangeProjection = 0.0
        SeatingDepth = 0.0
      End If
      ' FlowDirection is converted explicitly to Long, and the NPD object is split into its Size
      ' and its Units string.
      FlowDirection = CType(pipePortDef.FlowDirection, Long)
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
End Class
