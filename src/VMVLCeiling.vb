' Defines an equipment assembly symbol. ConstructOutputs turns five catalog dimensions into
' physical-aspect geometry: cylinders, an elliptical dish and tapered ruled tabs. Each piece is
' placed by a matrix from GetTransformationMatrix, and most pieces are also combined with a shared
' head offset that drops them by the hat depth and turns them -10 degrees about Z.
' EvaluateAssembly keeps a datum point and a cable port in step with the equipment occurrence,
' creating them on first evaluation and re-placing them afterwards unless the user controls them.
' _equipment is captured at the start of EvaluateAssembly and must be set before the cable port is
' created or placed. The nested PipingPort class copies a piping port definition into plain
' fields.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
''' <summary>
''' Outputs are declared variable. ConstructOutputs writes Hat, HatLower, Housing and Lumenaire1
''' only when conditions on the dimensions hold, so the set of named outputs can differ between
''' occurrences.
''' </summary>
<CacheOption(CacheOptionType.Cached)>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class VMVLCeiling
  Inherits EquipmentAssemblyDefinition
  Implements ICustomWeightCG
  'Declare Part Input(s)
  '----------------------
  <InputCatalogPart(1)>
  Public InputCatalogPart As InputCatalogPart
  ''' <summary>
  ''' Each InputDouble carries its input index, name, description and default. Indexes 2 to 6 follow
  ''' the catalog part at index 1, and the worked numbers in ConstructOutputs use these defaults.
  ''' </summary>
  <InputDouble(2, "DimHatDep", "Hat Depth", 0.051562)>
  Public DimHatDep As InputDouble
  <InputDouble(3, "DimHatWid", "Hat Width", 0.300482)>
  Public DimHatWid As InputDouble
  ''' <summary>
  ''' DimHeadDep sets the housing length and the LED placement depth.
  ''' </summary>
  <InputDouble(4, "DimHeadDep", "Head Depth", 0.280162)>
  Public DimHeadDep As InputDouble
  ''' <summary>
  ''' DimHeadDia drives most radii and offsets: the hat cylinders, the hinge and mount placement
  ''' radius, the dish and the Lumenaire cylinder all scale from it.
  ''' </summary>
  <InputDouble(5, "DimHeadDia", "Head Diameter", 0.273558)>
  Public DimHeadDia As InputDouble
  ''' <summary>
  ''' DimHousDia is used only for the housing cylinder radius.
  ''' </summary>
  <InputDouble(6, "DimHousDia", "Housing Diameter", 0.273558)>
  Public DimHousDia As InputDouble

  'Declare Assembly Output(s)
  '--------------------------
  <AssemblyOutput(1, "DatumPoint1")> <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Shown)>
  Public DatumPoint1 As AssemblyOutput
  ''' <summary>
  ''' CablePort1 is created and placed in EvaluateAssembly, and its orientation property is exposed
  ''' read-only.
  ''' </summary>
  <AssemblyOutput(2, "CablePort1")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Readonly)>
  Public CablePort1 As AssemblyOutput

  'Declare Aspect(s) and Output(s)
  '-------------------------------
  <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
  Public SimplePhysical As AspectDefinition

  'Declare equipment object instance
  '--------------------------
  Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

  ''' <summary>
  ''' Builds a 4x4 transform from a translation and three Euler angles. It first forms a unit
  ''' quaternion from the half-angles, then expands it into a rotation block, reading X, Y and Z of
  ''' eulerAngles as roll, pitch and yaw. It is declared without a return type, so the result comes
  ''' back as Object and callers assign or cast it to Matrix4X4.
  ''' </summary>
  Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
    ' yaw, pitch, roll
    Dim uy = Math.Sin(eulerAngles.Y / 2) : Dim ux = Math.Cos(eulerAngles.Y / 2)
    Dim uz = Math.Sin(eulerAngles.Z / 2) : Dim wz = Math.Cos(eulerAngles.Z / 2)
    Dim ex = Math.Sin(eulerAngles.X / 2) : Dim wx = Math.Cos(eulerAngles.X / 2)

    ' xx and xy are products shared by the x and w terms, so each is computed once.
    Dim xx = ux * wz
    Dim xy = uy * uz

    ' Quaternion (x, y, z, w) from the half-angle sines and cosines. Example: eulerAngles (0, 0,
    ' -10 degrees) gives ex = uy = 0, so x = y = 0, z = sin(-5 degrees) ≈ -0.0872 and w = cos(-5
    ' degrees) ≈ 0.9962, a pure turn about Z.
    Dim x = ex * xx - wx * xy
    Dim y = wx * uy * wz + ex * ux * uz
    Dim z = wx * ux * uz - ex * uy * wz
    Dim w = wx * xx + ex * xy

    Dim matrix As Matrix4X4 = New Matrix4X4()

    ' Elements 0 to 10 hold the standard quaternion-to-rotation terms, with 3, 7 and 11 left at
    ' zero. For (0, PI/2, 0) the quaternion is (0, 0.7071, 0, 0.7071), and the three triples
    ' become (0, 0, -1), (0, 1, 0) and (1, 0, 0).
    matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
    matrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
    matrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
    matrix.SetIndexValue(3, 0)

    matrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
    matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
    matrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
    matrix.SetIndexValue(7, 0)

    matrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
    matrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
    matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
    matrix.SetIndexValue(11, 0)

    ' The translation sits in elements 12 to 14 and element 15 is 1, so the last four entries
    ' carry the offset and the rotation block above is unaffected.
    matrix.SetIndexValue(12, translation.X)
    matrix.SetIndexValue(13, translation.Y)
    matrix.SetIndexValue(14, translation.Z)
    matrix.SetIndexValue(15, 1)
    Return matrix  ' return the transformation matrix

  End Function

  ''' <summary>
  ''' Builds every physical-aspect output. Each piece is made at the origin, then moved by xfm_csys,
  ''' a local placement from GetTransformationMatrix that is usually combined with
  ''' xform_head_offset. The locals xfm_csys, pth, polyline2, ruledSurface and Geom3D are reused
  ''' piece after piece, so each block rebuilds them before use.
  ''' </summary>
  Protected Overrides Sub ConstructOutputs()
    Try
      ' Set Output(s)
      Dim sym As New SymbolGeometryHelper
      Dim location As Ingr.SP3D.Common.Middle.Vector
      Dim rotation As Ingr.SP3D.Common.Middle.Vector
      Dim Geom3D As Geometry3d
      Dim xfm_csys As New Matrix4X4

      Dim xform_head_offset As New Matrix4X4

      ' Shared head offset: a drop of DimHatDep along Z plus a -10 degree turn about Z. It is
      ' combined into the hat, hinge, housing, LED and Lumenaire placements, but not into the two
      ' mounts.
      location = New Ingr.SP3D.Common.Middle.Vector(0, 0, -DimHatDep.Value)
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, 0, -10 * Math.PI / 180)
      xform_head_offset = GetTransformationMatrix(location, rotation)

      'Hat
      If DimHatDep.Value > 0 Then
      ' The hat cylinder is skipped when DimHatDep is zero or negative, since DimHatDep is also
      ' its length. With the defaults its radius is 0.136779 and its length 0.051562, placed at Z
      ' = DimHatDep before the head offset, with a PI/2 pitch.
      location = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimHatDep.Value)
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI / 2, 0)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      ' The active matrix is reset to identity so the cylinder is created at the origin and only
      ' xfm_csys positions it.
      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
      Geom3D = sym.CreateCylinder(Me.OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value)
      Geom3D.Transform(xfm_csys)
      SimplePhysical.Outputs("Hat") = Geom3D
      End If
      'Hat Lower
      If DimHatDep.Value > 0 Then
      ' HatLower has the same length as the hat but 98% of its radius, and it is placed at Z = 0.
      ' Its placement therefore differs from the hat's by DimHatDep in Z.
      location = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI / 2, 0)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
      Geom3D = sym.CreateCylinder(Me.OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, DimHatDep.Value)
      Geom3D.Transform(xfm_csys)
      SimplePhysical.Outputs("HatLower") = Geom3D
      End If

      ' capped is passed as the third argument of each Ruled3d below, and it is set to True again
      ' before every block.
      Dim capped As Boolean
      capped = True

      'Hinge Lower(1)
      location = New Ingr.SP3D.Common.Middle.Vector(0, DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4)
      rotation = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0, Math.PI / 2)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

      ' Each hinge is a ruled surface between two closed five-point rectangles, with the first
      ' point repeated last. pth is raised off the base, and polyline2 lies at Z = 0.
      Dim pth As Collection(Of Position)
      Dim polyline2 As Collection(Of Position)
      pth = New Collection(Of Position)
      ' With the defaults, pth lies at Z = (0.300482 - 0.273558)/2 + 0.136779 * 0.02 ≈ 0.016198.
      ' It spans Y from -0.012891 to -0.006541, a 0.00635 strip, and X spans ±0.015875 in both
      ' profiles.
      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))

      polyline2 = New Collection(Of Position)
      ' polyline2 spans Y from -DimHatDep/4 to +DimHatDep/4. With the defaults, the surface
      ' therefore tapers from 0.03175 by 0.025781 at the base to 0.03175 by 0.00635 at the raised
      ' end.
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))


      Dim pth3d As LineString3d
      Dim polyline3d2 As LineString3d
      pth3d = New LineString3d(pth)
      polyline3d2 = New LineString3d(polyline2)

      Dim ruledSurface As Ruled3d
      ruledSurface = New Ruled3d(pth3d, polyline3d2, capped)

      ' The constant matrix has rows (0,1,0), (0,0,1) and (1,0,0), which permute X, Y and Z
      ' cyclically. It is combined with xfm_csys, and every hinge and mount uses the same
      ' permutation.
      ruledSurface.Transform(xfm_csys * New Matrix4X4({0, 1, 0, 0,
                                                       0, 0, 1, 0,
                                                       1, 0, 0, 0,
                                                       0, 0, 0, 1}, True))
      SimplePhysical.Outputs("HingeLower1") = ruledSurface

      'Hinge Lower(2)

      capped = True

      ' Lower hinge 2 mirrors hinge 1: it sits on the -Y side with a Z turn of -PI/2 instead of
      ' PI/2, and its profiles are rebuilt with the same values.
      location = New Ingr.SP3D.Common.Middle.Vector(0, -(DimHeadDia.Value / 2) * 0.98, -DimHatDep.Value / 4)
      rotation = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0, -Math.PI / 2)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())


      pth = New Collection(Of Position)

      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))
      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02)))

      polyline2 = New Collection(Of Position)
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))

      pth3d = New LineString3d(pth)
      polyline3d2 = New LineString3d(polyline2)

      ruledSurface = New Ruled3d(pth3d, polyline3d2, capped)


      ruledSurface.Transform(xfm_csys * New Matrix4X4({0, 1, 0, 0,
                                                       0, 0, 1, 0,
                                                       1, 0, 0, 0,
                                                       0, 0, 0, 1}, True))
      SimplePhysical.Outputs("HingeLower2") = ruledSurface

      'Hinge Upper(1)

      capped = True

      ' The upper hinges sit at 99% of the head radius, a quarter hat depth above Z = 0, with no
      ' flip about X. Their raised profile uses a 1% radial term instead of 2%, so with the
      ' defaults pth lies at Z ≈ 0.013462 + 0.001368 = 0.014830.
      location = New Ingr.SP3D.Common.Middle.Vector(0, DimHeadDia.Value / 2 * 0.99, DimHatDep.Value / 4)
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI / 2)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())


      pth = New Collection(Of Position)

      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))

      polyline2 = New Collection(Of Position)
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))

      pth3d = New LineString3d(pth)
      polyline3d2 = New LineString3d(polyline2)

      ruledSurface = New Ruled3d(pth3d, polyline3d2, capped)


      ruledSurface.Transform(xfm_csys * New Matrix4X4({0, 1, 0, 0,
                                                       0, 0, 1, 0,
                                                       1, 0, 0, 0,
                                                       0, 0, 0, 1}, True))
      SimplePhysical.Outputs("HingeUpper1") = ruledSurface

      'Hinge Upper(2)

      capped = True

      ' Upper hinge 2 is the -Y counterpart of upper hinge 1, turned -PI/2 about Z.
      location = New Ingr.SP3D.Common.Middle.Vector(0, -(DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4)
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, 0, -Math.PI / 2)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())


      pth = New Collection(Of Position)
      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))

      polyline2 = New Collection(Of Position)

      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))

      pth3d = New LineString3d(pth)
      polyline3d2 = New LineString3d(polyline2)

      ruledSurface = New Ruled3d(pth3d, polyline3d2, capped)


      ruledSurface.Transform(xfm_csys * New Matrix4X4({0, 1, 0, 0,
                                                       0, 0, 1, 0,
                                                       1, 0, 0, 0,
                                                       0, 0, 0, 1}, True))
      SimplePhysical.Outputs("HingeUpper2") = ruledSurface

      'Housing
      If DimHeadDep.Value - DimHatDep.Value * 3 > 0 Then
      ' The housing exists only when DimHeadDep exceeds three hat depths, since that difference is
      ' its length. With the defaults it is 0.280162 - 0.154686 = 0.125476 long, with radius
      ' DimHousDia/2, placed at Z = -1.5 * DimHatDep = -0.077343.
      location = New Ingr.SP3D.Common.Middle.Vector(0, 0, -(DimHatDep.Value * 1.5))
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI / 2, 0)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
      Geom3D = sym.CreateCylinder(Me.OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - (DimHatDep.Value * 3))
      Geom3D.Transform(xfm_csys)
      SimplePhysical.Outputs("Housing") = Geom3D
      End If
      'LED
      location = New Ingr.SP3D.Common.Middle.Vector(0, 0, -(DimHeadDep.Value - (DimHatDep.Value * 1.5)))
      ' The LED dish is always built. It is placed at Z = -(DimHeadDep - 1.5 * DimHatDep), which
      ' with the defaults is -0.202819, equal to the housing's Z of -0.077343 minus its length of
      ' 0.125476. Its sizes come from 80% of the head radius (0.109423) and half the hat depth.
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI / 2, 0)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
      Geom3D = sym.CreateEllipticalDish(Me.OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
      Geom3D.Transform(xfm_csys)
      SimplePhysical.Outputs("LED") = Geom3D

      'Lumenaire 1
      If DimHatDep.Value / 2 > 0 Then
      ' The test DimHatDep/2 > 0 is equivalent to DimHatDep > 0. The cylinder has 70% of the head
      ' radius and half the hat depth as its length, and it is placed at Z = -DimHatDep.
      location = New Ingr.SP3D.Common.Middle.Vector(0, 0, -DimHatDep.Value)
      rotation = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI / 2, 0)
      xfm_csys = GetTransformationMatrix(location, rotation)
      xfm_csys = xform_head_offset * xfm_csys

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
      Geom3D = sym.CreateCylinder(Me.OccurrenceConnection, DimHeadDia.Value * 0.7 / 2, DimHatDep.Value / 2)
      Geom3D.Transform(xfm_csys)
      SimplePhysical.Outputs("Lumenaire1") = Geom3D
      End If
      'Mount 1

      capped = True

      ' The mounts sit at 99% of the head radius on ±X, a quarter hat depth below Z = 0. Their
      ' xfm_csys is not combined with xform_head_offset, so they get neither the DimHatDep drop
      ' nor the -10 degree turn. Their profiles are narrower, with X spanning ±0.0127.
      location = New Ingr.SP3D.Common.Middle.Vector(DimHeadDia.Value / 2 * 0.99, 0, -DimHatDep.Value / 4)
      rotation = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0, 0)
      xfm_csys = GetTransformationMatrix(location, rotation)

      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())


      pth = New Collection(Of Position)

      pth.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.0127, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.0127, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))

      polyline2 = New Collection(Of Position)
      polyline2.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))

      pth3d = New LineString3d(pth)
      polyline3d2 = New LineString3d(polyline2)

      ruledSurface = New Ruled3d(pth3d, polyline3d2, capped)

      ruledSurface.Transform(xfm_csys * New Matrix4X4({0, 1, 0, 0,
                                                       0, 0, 1, 0,
                                                       1, 0, 0, 0,
                                                       0, 0, 0, 1}, True))
      SimplePhysical.Outputs("Mount1") = ruledSurface

      'Mount 2

      capped = True

      ' Mount 2 is the -X counterpart of mount 1, turned PI about Z in addition to the PI flip
      ' about X.
      location = New Ingr.SP3D.Common.Middle.Vector(-(DimHeadDia.Value / 2) * 0.99, 0, -DimHatDep.Value / 4)
      rotation = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0, Math.PI)
      xfm_csys = GetTransformationMatrix(location, rotation)


      sym.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())


      pth = New Collection(Of Position)
      pth.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(-0.0127, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.0127, 0.00635 - (DimHatDep.Value / 2 / 2) + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
      pth.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.000, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))

      polyline2 = New Collection(Of Position)

      polyline2.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0))
      polyline2.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))

      pth3d = New LineString3d(pth)
      polyline3d2 = New LineString3d(polyline2)

      ruledSurface = New Ruled3d(pth3d, polyline3d2, capped)


      ruledSurface.Transform(xfm_csys * New Matrix4X4({0, 1, 0, 0,
                                                       0, 0, 1, 0,
                                                       1, 0, 0, 0,
                                                       0, 0, 0, 1}, True))
      SimplePhysical.Outputs("Mount2") = ruledSurface

    Catch ex As Exception
      ' Throw on its own rethrows the same exception with its original stack trace, so the caller
      ' sees where geometry creation failed.
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Keeps the datum point and the cable port in step with the occurrence. Each one is skipped if
  ''' the user deleted it, created when absent, and otherwise re-placed unless the user controls its
  ''' behavior. Independent deletion is allowed only when the user controls it.
  ''' </summary>
  Public Overrides Sub EvaluateAssembly()
    Try
      ' Get equipment object instance
      _equipment = CType(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

      ' Evaluate Datum Point Asset
      If Not DatumPoint1.HasBeenDeletedByUser Then
        ' On first evaluation the point is created and placed; on later evaluations
        ' EvaluateDatumPoint1 runs again to restore its placement.
        If DatumPoint1.Output Is Nothing Then
          DatumPoint1.Output = CreateDatumPoint1()
        Else
          If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then Call EvaluateDatumPoint1(DatumPoint1.Output)
        End If
        DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
      End If


      ' Evaluate Cable port Asset
      If Not CablePort1.HasBeenDeletedByUser Then
        ' CreateCablePort1 reads _equipment for the part number and matrix, so _equipment must
        ' already be assigned at the top of this method.
        If CablePort1.Output Is Nothing Then
          CablePort1.Output = CreateCablePort1()
        Else
          If Not IsBehaviorControlledByUser(CablePort1.Output) Then Call EvaluateCablePort1(CablePort1.Output)
        End If
        CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
      End If

      ' The weight and CG handler is called last, after the ports exist. Its body is empty, so
      ' nothing is computed here.
      EvaluateWeightCG(Me.Occurrence)
    Catch ex As Exception
      Throw
    End Try
  End Sub
  ''' <summary>
  ''' Builds cable port 1 for the equipment, using its part number and port index 1. It then places
  ''' the port through EvaluateCablePort1, so creation and re-evaluation share one placement
  ''' routine.
  ''' </summary>
  Private Function CreateCablePort1() As BusinessObject
    ' Create Cable port1
    Dim cblPort As CablePort = New CablePort(Me._equipment.Part.PartNumber, 1, Me._equipment, False)
    cblPort.PortConstraint.ReferenceGeometry = CablePort1.Output

    Dim portBO As BusinessObject = cblPort
    Call EvaluateCablePort1(portBO)
    Return portBO
  End Function
  Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
    ' Where is the Cable port located?
    Dim cblPort As CablePort = CType(businessObject, CablePort)
    ' The placement type is set on every evaluation, not only at creation.
    cblPort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    Dim location As Vector = New Vector(0, 0, 0)
    Dim rotation As Vector = New Vector(0, Math.PI / 2, 0)
    ' The local transform (zero translation, PI/2 pitch) is composed with the equipment's matrix
    ' so the port moves with the equipment. CType is needed because GetTransformationMatrix
    ' returns Object.
    Dim portxform As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(location, rotation), Matrix4X4)
    cblPort.Location = portxform.Origin
    ' The port normal is the X axis of the composed transform, so it depends on both the equipment
    ' rotation and the PI/2 pitch.
    cblPort.NormalVector = portxform.XAxis
  End Sub
  ''' <summary>
  ''' Creates the datum shape named DatumPoint1 at the origin with no axis direction, then places it
  ''' through EvaluateDatumPoint1.
  ''' </summary>
  Private Function CreateDatumPoint1() As BusinessObject
    Dim location As Position = New Position(0, 0, 0)
    Dim datumObject As GenericShape =
    MyBase.CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.UNSPECIFIED, location, False)
    ' Return as business object
    Dim businessObject As BusinessObject = datumObject
    Call EvaluateDatumPoint1(businessObject)
    Return businessObject
  End Function
  Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
    ' Where is the Datum point located?
    Dim datumObject As GenericShape = CType(businessObject, GenericShape)
    Dim location As Position = New Position(0, 0, 0)
    ' Pins the datum to (0,0,0) relative to its parent on each call. EvaluateAssembly skips this
    ' call when the user controls the datum's behavior.
    MyBase.SetChildPositonRelativeToParent(datumObject, location)
  End Sub
  ''' <summary>
  ''' Wrapper over Math.Atan that returns radians in the range -PI/2 to PI/2.
  ''' </summary>
  Private Function ArcTan(ByVal d As Double) As Double
    Return System.Math.Atan(d)
  End Function
  ''' <summary>
  ''' Required by ICustomWeightCG and called from EvaluateAssembly. The empty body sets no weight or
  ''' center of gravity.
  ''' </summary>
  Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

  End Sub

  ''' <summary>
  ''' Flat snapshot of a PipePortDef, taken in the constructor. Later changes to the definition are
  ''' not reflected in these fields.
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

    Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

      Me.EndPractice = pipePortDef.EndPractice
      Me.EndPreparation = pipePortDef.EndPreparation
      Me.EndStandard = pipePortDef.EndStandard
      Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
      Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
      Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
      Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
      ' FlangeProjection and SeatingDepth take the definition's values only when TerminationClass
      ' is 5; for any other class both are zero. FlangeProjectionOrSocketOffset and
      ' SeatingOrGrooveOrSocketDepth are copied in every case.
      If pipePortDef.TerminationClass = 5 Then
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
      ' NPD is split into its numeric size here and its unit string in NPDUnitType.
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
      Me.SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
      Me.TerminationClass = pipePortDef.TerminationClass
      Me.TerminationSubClass = pipePortDef.TerminationSubClass
      Me.WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback

    End Sub

  End Class

End Class
