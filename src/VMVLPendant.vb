' Builds the 3D symbol of an equipment item from five dimension inputs, and attaches a datum point
' and a cable port to each occurrence. ConstructOutputs creates each physical shape, places it
' with a matrix from GetTransformationMatrix combined with one shared vertical shift of DimHatDep,
' and stores it under a fixed key in the SimplePhysical aspect. EvaluateAssembly first stores the
' occurrence in _equipment, which the cable port methods read. It then creates each assembly
' output on the first run, or re-evaluates it while the user does not control it. The nested
' PipingPort class copies a pipe port definition into plain fields, and the weight and CG hook has
' an empty body.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' The physical outputs are not a fixed set: the hat, housing and luminaire shapes are only added
''' when their size tests pass, so the list of outputs varies with the inputs.
''' </summary>
<CacheOption(CacheOptionType.Cacheable), _
VariableOutputs(), _
SymbolVersion("1.0.0.0")>
Public Class VMVLPendant
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly from Occurrence. CreateCablePort1 and
    ''' EvaluateCablePort1 read it for the part number, the system and the matrix, so they must only
    ''' run after that assignment.
    ''' </summary>
    Dim _equipment As Equipment 'Reference of Equipment

    'Inputs
    
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Drives nearly every offset in ConstructOutputs: the shared downward shift, the hat lengths,
    ''' the hinge heights and the sizes of the housing, LED and luminaire. A value of zero or less
    ''' suppresses the hat and luminaire cylinders, but the hinges and the LED dish are still built
    ''' from it.
    ''' </summary>
    <InputDouble(2, "DimHatDep", "Hat Depth", 0.0508)>
    Public DimHatDep As InputDouble

    ''' <summary>
    ''' Used only in the hinge outer profile, as half the overhang beyond the head diameter. With
    ''' the defaults this is (0.295148 - 0.258572) / 2 = 0.018288.
    ''' </summary>
    <InputDouble(3, "DimHatWid", "Hat Width", 0.295148)>
    Public DimHatWid As InputDouble

    ''' <summary>
    ''' Used only for the housing length, DimHeadDep - 3 * DimHatDep (0.2794 - 0.1524 = 0.127 by
    ''' default), and for the depth of the LED dish below the origin.
    ''' </summary>
    <InputDouble(4, "DimHeadDep", "Head Depth", 0.2794)>
    Public DimHeadDep As InputDouble

    ''' <summary>
    ''' Radii are fractions of this diameter: 1.0 and 0.98 for the two hat cylinders, 0.8 for the
    ''' LED dish and 0.7 for the luminaire. The hinge side offsets are 0.98 or 0.99 times its
    ''' radius.
    ''' </summary>
    <InputDouble(5, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble

    ''' <summary>
    ''' Used only as the housing cylinder diameter; with the default it is halved to a radius of
    ''' 0.129286.
    ''' </summary>
    <InputDouble(6, "DimHousDia", "Housing Diameter", 0.258572)>
    Public DimHousDia As InputDouble

    'Outputs

    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Remove)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Created and refreshed from EvaluateAssembly through CreateCablePort1 and EvaluateCablePort1,
    ''' which take the port's normal from the x axis of its placement matrix.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Set)>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Receives each shape built in ConstructOutputs under its string key. Keys whose size guard
    ''' fails are not assigned in that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ' Return Transformation Matrix
    Private Function GetTransformationMatrix(translation As Ingr.SP3D.Common.Middle.Vector,
                                             eulerAngles As Ingr.SP3D.Common.Middle.Vector)

        ' The angles are read as roll about X, pitch about Y and yaw about Z. They are turned into
        ' a unit quaternion (x, y, z, w), then into the rotation entries, and the translation is
        ' stored beside them.
        Dim matrix As Matrix4X4

        ' Despite the names, each c holds the sine and each s the cosine of a half angle. The
        ' products below are the usual roll-pitch-yaw to quaternion formulas.
        Dim c2 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim s2 As Double = Math.Cos(eulerAngles.Y / 2)
        Dim c3 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim s3 As Double = Math.Cos(eulerAngles.Z / 2)
        Dim c1 As Double = Math.Sin(eulerAngles.X / 2)
        Dim s1 As Double = Math.Cos(eulerAngles.X / 2)
        Dim s2s3 As Double = s2 * s3
        Dim c2c3 As Double = c2 * c3
        ' Example with angles (0, pi/2, 0): c1 = c3 = 0, s1 = s3 = 1 and c2 = s2 = 0.7071. This
        ' gives x = 0, y = 0.7071, z = 0 and w = 0.7071.
        Dim x As Double = (c1 * s2s3) - (s1 * c2c3)
        Dim y As Double = (s1 * c2 * s3) + (c1 * s2 * c3)
        Dim z As Double = (s1 * s2 * c3) - (c1 * c2 * s3)
        Dim w As Double = (s1 * s2s3) + (c1 * c2c3)

        matrix = New Matrix4X4()
        ' Entries 0 to 2 are the image of the unit x axis under the quaternion rotation, 4 to 6
        ' the image of y, and 8 to 10 the image of z. For the example above they come out as (0,
        ' 0, -1), (0, 1, 0) and (1, 0, 0).
        matrix.SetIndexValue(0, (w * w) + (x * x) - (y * y) - (z * z))
        matrix.SetIndexValue(1, (2 * x * y) + (2 * w * z))
        matrix.SetIndexValue(2, (2 * x * z) - (2 * w * y))
        ' The fourth entry of each axis group is zero and entry 15 is one, so the result is a
        ' rotation plus a translation, with no scaling or projection.
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * x * y) - (2 * w * z))
        matrix.SetIndexValue(5, (w * w) - (x * x) + (y * y) - (z * z))
        matrix.SetIndexValue(6, (2 * y * z) + (2 * w * x))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * x * z) + (2 * w * y))
        matrix.SetIndexValue(9, (2 * y * z) - (2 * w * x))
        matrix.SetIndexValue(10, (w * w) - (x * x) - (y * y) + (z * z))
        matrix.SetIndexValue(11, 0)
        ' Entries 12 to 14 carry the translation unchanged; the angles never affect them.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix

    End Function

    ''' <summary>
    ''' Every shape follows the same steps: compute a local origin and angles, turn them into a
    ''' matrix, put symMatrix on its left, create the shape in the helper, move it with Transform,
    ''' then store it in SimplePhysical.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim headBase As ControlPoint
        Dim bo As BusinessObject
        Dim ptList As List(Of Position)
        Try
            ' One helper serves all shapes. Its active matrix is replaced before each one, so no
            ' placement carries over from one shape to the next.
            Dim symbolGeomHlpr As SymbolGeometryHelper = New SymbolGeometryHelper()
            Dim origin As Ingr.SP3D.Common.Middle.Vector
            Dim angles As Ingr.SP3D.Common.Middle.Vector
            Dim shape As Geometry3d

            ' Set the symbol's origin and orientation
            Dim symAngles As Ingr.SP3D.Common.Middle.Vector
            Dim symOrigin As Ingr.SP3D.Common.Middle.Vector

            Dim symMatrix As Matrix4X4 = New Matrix4X4()
            Dim matrix As Matrix4X4 = New Matrix4X4()

            ' Shared offset of -DimHatDep along z with no rotation (-0.0508 by default). Every
            ' part's own matrix is multiplied by it on the left, so changing it moves all parts
            ' together.
            symOrigin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            symAngles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(symOrigin, symAngles)

         
            'Hat Cylinder upper

            If DimHatDep.Value > 0.0 Then
                origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, DimHatDep.Value)
                angles = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                matrix = GetTransformationMatrix(origin, angles)
                matrix = symMatrix * matrix
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                ' The upper hat radius is the full head radius, 0.129286 with the default
                ' diameter, and its length is DimHatDep.
                shape = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value)
                shape.Transform(matrix)
                SimplePhysical.Outputs("Hat") = shape
            End If

            'Hat Cylinder lower

            If DimHatDep.Value > 0.0 Then
                origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0)
                angles = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                matrix = GetTransformationMatrix(origin, angles)
                matrix = symMatrix * matrix
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                ' This cylinder is slightly narrower, at 98 percent of the head radius (0.126700
                ' by default), with the same length. It is placed at a local origin of zero
                ' instead of +DimHatDep.
                shape = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, (DimHeadDia.Value * 0.98) / 2, DimHatDep.Value)
                shape.Transform(matrix)
                SimplePhysical.Outputs("HatLower") = shape
            End If

            ' Hinge Lower 1
            Dim bIsHLCreated1 As Boolean = True

            ' Placed sideways by 98 percent of the head radius (0.126700 by default) and down by a
            ' quarter of DimHatDep (0.0127). The angles (pi, 0, pi/2) differ from the other lower
            ' hinge only in the sign of the yaw.
            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, (DimHeadDia.Value / 2) * 0.98, -(DimHatDep.Value / 4))
            angles = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0.0, Math.PI / 2)
            matrix = GetTransformationMatrix(origin, angles)
            matrix = symMatrix * matrix
            symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

            Dim ptCol As Collection(Of Position) 'Position Collection
            ptCol = New Collection(Of Position)
            ' Outer profile: a closed rectangle (the fifth point repeats the first), 0.0254 wide
            ' in x, spanning y from -DimHatDep/4 to 0.00635 - DimHatDep/4. It lies at height
            ' (DimHatWid - DimHeadDia)/2 plus 1 percent of DimHeadDia. With the defaults, y runs
            ' from -0.0127 to -0.00635 and the height is 0.018288 + 0.002586 = 0.020874.
            ptCol.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            Dim ptCol2 As Collection(Of Position) 'Position Collection
            ptCol2 = New Collection(Of Position)
            ' Inner profile: a closed square at height zero, 0.0254 in x by DimHatDep/2 in y
            ' (0.0254 by default), centred on the origin. Its corners are listed in the same order
            ' as the outer rectangle.
            ptCol2.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol2.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol2.Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol2.Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol2.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ' Ruled surface between the two rectangles, tapering from the square at height zero to
            ' the narrow strip above it.
            shape = New Ruled3d(New LineString3d(ptCol), New LineString3d(ptCol2), True)
            ' The fixed matrix is a pure axis permutation with zero translation, so it only
            ' reorders the profile's axes and adds no offset or size change of its own.
            shape.Transform(matrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower1") = shape

            ' Hinge Lower 2
            Dim bIsHLCreated2 As Boolean = True

            ' Mirror of the first lower hinge across y: the side offset and the yaw change sign,
            ' and everything else matches.
            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, -(DimHeadDia.Value / 2) * 0.98, -(DimHatDep.Value / 4))
            angles = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0.0, -Math.PI / 2)
            matrix = GetTransformationMatrix(origin, angles)
            matrix = symMatrix * matrix
            symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

            Dim ptCol3 As Collection(Of Position) 'Position Collection
            ptCol3 = New Collection(Of Position)
            ' Same outer rectangle as the first lower hinge.
            ptCol3.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol3.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol3.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol3.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            ptCol3.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.02))) 'optional add - Hinge width
            Dim ptCol4 As Collection(Of Position) 'Position Collection
            ptCol4 = New Collection(Of Position)
            ptCol4.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol4.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol4.Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol4.Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol4.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            shape = New Ruled3d(New LineString3d(ptCol3), New LineString3d(ptCol4), True)
            shape.Transform(matrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower2") = shape

            ' Hinge Upper 1
            Dim bIsHUCreated1 As Boolean = True

            ' The upper hinges sit a quarter of DimHatDep above the local origin instead of below
            ' it, 99 percent out along the radius, and have no pi roll.
            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, (DimHeadDia.Value / 2) * 0.99, (DimHatDep.Value / 4))
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, Math.PI / 2)
            matrix = GetTransformationMatrix(origin, angles)
            matrix = symMatrix * matrix
            symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

            Dim ptCol5 As Collection(Of Position) 'Position Collection
            ptCol5 = New Collection(Of Position)
            ' Same profile as the lower hinges, except the height adds only half a percent of
            ' DimHeadDia: 0.018288 + 0.001293 = 0.019581 with the defaults.
            ptCol5.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol5.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol5.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol5.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol5.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            Dim ptCol6 As Collection(Of Position) 'Position Collection
            ptCol6 = New Collection(Of Position)
            ptCol6.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol6.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol6.Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol6.Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol6.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            shape = New Ruled3d(New LineString3d(ptCol5), New LineString3d(ptCol6), True)
            shape.Transform(matrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper1") = shape

            ' Hinge Upper 2
            Dim bIsHUCreated2 As Boolean = True

            ' Mirror of the first upper hinge across y, with the side offset and the yaw negated.
            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, -(DimHeadDia.Value / 2) * 0.99, (DimHatDep.Value / 4))
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -Math.PI / 2)
            matrix = GetTransformationMatrix(origin, angles)
            matrix = symMatrix * matrix
            symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

            Dim ptCol7 As Collection(Of Position) 'Position Collection
            ptCol7 = New Collection(Of Position)
            ptCol7.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol7.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol7.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol7.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            ptCol7.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01))) 'optional add - Hinge width
            Dim ptCol8 As Collection(Of Position) 'Position Collection
            ptCol8 = New Collection(Of Position)
            ptCol8.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol8.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            ptCol8.Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol8.Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0)) 'optional add - Hinge height
            ptCol8.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0)) 'optional add - Hinge height
            shape = New Ruled3d(New LineString3d(ptCol7), New LineString3d(ptCol8), True)
            shape.Transform(matrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper2") = shape

            'Cylinder housing 

            If DimHeadDep.Value - (DimHatDep.Value * 3) > 0.0 Then
                ' Local origin 1.5 hat depths down, which is -0.0762 by default.
                origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -(DimHatDep.Value * 1.5))
                angles = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                matrix = GetTransformationMatrix(origin, angles)
                matrix = symMatrix * matrix
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                shape = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - (DimHatDep.Value * 3))
                shape.Transform(matrix)
                SimplePhysical.Outputs("Housing") = shape
            End If

            'Head

            ' Cylinder head LED
            Dim bIsC As Boolean = True
            ' Local origin at -(DimHeadDep - 1.5 * DimHatDep), which is -0.2032 by default. The
            ' code applies no size test to this dish.
            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -(DimHeadDep.Value - (DimHatDep.Value * 1.5)))
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
            matrix = GetTransformationMatrix(origin, angles)
            matrix = symMatrix * matrix
            symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())

            ' The dish radius is 40 percent of the head diameter (0.103429 by default), and both
            ' remaining size arguments are half a hat depth, 0.0254.
            shape = symbolGeomHlpr.CreateEllipticalDish(OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            shape.Transform(matrix)
            SimplePhysical.Outputs("LED") = shape

            'Cylinder head Lumenaire

            If DimHatDep.Value / 2 > 0.0 Then
                origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
                angles = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                matrix = GetTransformationMatrix(origin, angles)
                matrix = symMatrix * matrix
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                ' The radius is 70 percent of the head radius (0.090500 by default) and the length
                ' is half a hat depth, placed at the same local -DimHatDep used by the shared
                ' shift.
                shape = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.7 / 2, DimHatDep.Value / 2)
                shape.Transform(matrix)
                SimplePhysical.Outputs("Lumenaire1") = shape
            End If

            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(origin, angles)

            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(origin, angles)

            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(origin, angles)

            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(origin, angles)

            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(origin, angles)

            origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            angles = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            symMatrix = GetTransformationMatrix(origin, angles)

        Catch
            ' Rethrows the original exception, so a failure in any shape ends the whole method and
            ' propagates to the caller.
            Throw
        End Try

    End Sub


    ' ----------------------------------------------------
    '     METHOD:  EvaluateAssembly()
    '      NOTE: Add code that will be executed during evaluation
    ' ----------------------------------------------------
    Public Overrides Sub EvaluateAssembly()

        Try
            ' Must come first, because both cable port methods read _equipment. The cast raises an
            ' exception if the occurrence is not an Equipment.
            _equipment = CType(Occurrence, Equipment)

            'Create/Evaluate output object
            'DatumPoint1
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output, and
                ' this is re-checked on every evaluation.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'CablePort1
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'Evaluate Weight and CG for the Equipment
            EvaluateWeightCG(Occurrence)

        Catch
            Throw
        End Try
    End Sub

    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As CablePort
        ' The port gets the catalog part number, port index 1, and the equipment cast to ISystem.
        cablePort = New CablePort(_equipment.Part.PartNumber, _
                                  1, _
                                  CType(_equipment, ISystem), _
                                  False) ' Indicates this port can be deleted independently
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim bo As BusinessObject = cablePort
        ' Placement comes from the same method used on later evaluations, so a new port and a
        ' refreshed one are placed identically.
        EvaluateCablePort1(bo)
        Return bo
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.Origin

        Dim origin As Ingr.SP3D.Common.Middle.Vector
        Dim angles As Ingr.SP3D.Common.Middle.Vector
        Dim matrix As Matrix4X4
        Dim equipmentMatrix As Matrix4X4
        ' The port follows the equipment: its frame is the equipment matrix multiplied by a local
        ' rotation of pitch pi/2 with zero translation.
        equipmentMatrix = _equipment.Matrix

        origin = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0)
        ' On its own, this rotation carries the unit x axis to (0, 0, -1), as traced in
        ' GetTransformationMatrix. With an unrotated equipment, the normal therefore points along
        ' -z.
        angles = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
        matrix = GetTransformationMatrix(origin, angles)
        matrix = equipmentMatrix * matrix
        ' The location is the origin of the combined matrix and the normal is its x axis; both are
        ' recomputed on every refresh.
        cablePort.Location = matrix.Origin
        cablePort.NormalVector = matrix.XAxis

    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum starts at the local zero position, and EvaluateDatumPoint1 applies the same
        ' zero offset again right after creation.
        Dim position As New Position(0, 0, 0)
        Dim genericShape1 As GenericShape = CreateDatumShape _
                     ("DatumPoint1", _
                     AspectID.Physical, _
                     AxisDirection.Not_Applicable, _
                     position, _
                     False)   ' Indicates this shape  can be deleted independently

        Dim bo As BusinessObject = genericShape1
        EvaluateDatumPoint1(bo)
        Return bo
    End Function


    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim genericShape As GenericShape = CType(businessObject, GenericShape)

        ' The shape to have a location equal to the location of the corresponding port origin

        Dim position As New Position(0, 0, 0)
        ' Every evaluation that reaches here passes the same zero offset, so the dimension inputs
        ' never move the datum.
        SetChildPositonRelativeToParent(genericShape, position)

    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        ' Thin wrapper; the result is in radians and lies strictly between -pi/2 and pi/2.
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Plain data holder, filled once in its constructor from a PipePortDef, with no behavior of
    ''' its own.
    ''' </summary>
    Private Class PipingPort

#Region " Member Data "

        Public EndPractice As Int64
        Public EndPreparation As Int64
        Public EndStandard As Int64
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        ''' <summary>
        ''' FlangeProjection and SeatingDepth are not straight copies: the constructor fills them
        ''' only for socket ends and sets them to zero otherwise.
        ''' </summary>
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
#End Region

        Public Sub New(pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' For a socket termination, the two values are taken from the combined offset and
            ' depth fields. Every other termination class gets zero for both, while the combined
            ' fields themselves are still copied unchanged elsewhere in the constructor.
            If pipePortDef.TerminationClass = PortTerminationType.Socket Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If

            ' Explicit conversion to the Int64 field type.
            FlowDirection = CType(pipePortDef.FlowDirection, Int64)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' Splits the nominal diameter into its numeric size here and its units string on the
            ' next line.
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
    ''' Called at the end of each EvaluateAssembly. The body is empty, so no weight or centre of
    ''' gravity is computed here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG


    End Sub

End Class
