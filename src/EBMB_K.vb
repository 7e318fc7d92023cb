' Builds a parametric equipment symbol from fourteen dimension inputs and keeps a datum point and
' six cable ports on the placed equipment. ConstructOutputs builds extruded rectangles, cylinders
' and trapezoid prisms in a local frame, transforms each one and stores it under a fixed key in
' the Physical aspect. EvaluateAssembly runs on each edit and creates or re-places the datum and
' the cable ports. Every placement, for shapes and ports alike, goes through
' GetTransformationMatrix, which turns a translation and Euler angles into a 4x4 matrix. The port
' methods multiply the equipment's own matrix by the same local transforms the conduit cylinders
' use, so ports and conduits share positions. The equipment field must be set before any port
' method runs, because each one reads the equipment's part number and matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' These class-level attributes set output variability, caching and the symbol version for the
''' assembly definition below. The class also implements ICustomWeightCG, and EvaluateAssembly calls
''' its EvaluateWeightCG as the last step of each evaluation.
''' </summary>
<VariableOutputs()>
<CacheOption(CType(4, CacheOptionType))>
<SymbolVersion("1.0.0.0")>
Public Class EBMB_K : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG
    ' ---------------------------------------------------------------
    ' Modules
    ' ---------------------------------------------------------------
    ' ---------------------------------------------------------------
    ' Module:  Equipment
    ' Purpose: Instance, inputs and parameters
    ' ---------------------------------------------------------------

    Private _equipment As Equipment
    ''' <summary>
    ''' Input 1 is the catalog part and inputs 2 to 14 are the dimension doubles below. Each
    ''' attribute gives an index, a name, a description and a default. Geometry and port code read
    ''' them through .Value, so changing one alters both the drawn shapes and the port positions
    ''' that depend on it.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Besides scaled uses (0.15A, 0.2A, 0.5A), DimA works with DimB. A - B (default 1.095248 -
    ''' 1.0541 = 0.041148) is the thickness unit for the head and mount plates, and 2B - A (default
    ''' 1.012952) is the height of the second body box and the first prism.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 1.095248)>
    Public DimA As InputDouble
    ''' <summary>
    ''' DimB sets the conduit length and the z = ±B/2 levels of conduits and ports. Together with
    ''' DimP it places the small cylinder and the second prism at z = P - B/2.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 1.0541)>
    Public DimB As InputDouble
    ''' <summary>
    ''' DimC is the Z height of the first body box. Fractions of it size the stability bars (0.15C
    ''' tall, at z = ±0.35C), the small cylinder radius (0.025C) and parts of both prisms.
    ''' </summary>
    <InputDouble(4, "DimC", "C", 1.08331)>
    Public DimC As InputDouble
    ''' <summary>
    ''' DimD spaces the mount groups in Y. Every group's boxes sit at local y = 0.5D, and groups 2
    ''' and 4 are shifted by -D. With the default 0.3048 the groups land at y = +0.1524 and y =
    ''' -0.1524.
    ''' </summary>
    <InputDouble(5, "DimD", "D", 0.3048)>
    Public DimD As InputDouble
    ''' <summary>
    ''' DimE is the Y width of the first body box. 0.8E widens the second box, 0.3E is the head box
    ''' depth, and (F - E) terms size the small cylinder and the second prism.
    ''' </summary>
    <InputDouble(6, "DimE", "E", 0.44831)>
    Public DimE As InputDouble
    ''' <summary>
    ''' DimF places the stability bars at y = +0.5F and the head boxes at y = ±0.5F. Each of these
    ''' extrudes from there toward y = 0.
    ''' </summary>
    <InputDouble(7, "DimF", "F", 0.515112)>
    Public DimF As InputDouble
    ''' <summary>
    ''' DimG is the main length along X. The two body boxes span from x = M - 1.1G to x = -0.7G,
    ''' which with the default M = G is -0.1G to -0.7G. Every guard on a G-based length holds only
    ''' while G is positive.
    ''' </summary>
    <InputDouble(8, "DimG", "G", 0.277368)>
    Public DimG As InputDouble
    ''' <summary>
    ''' DimJ sizes the conduits: Cylinder2 and Cylinder4 use J/2 (default 0.0381) and Cylinder3 uses
    ''' J/4 (default 0.01905).
    ''' </summary>
    <InputDouble(9, "DimJ", "J", 0.0762)>
    Public DimJ As InputDouble
    ''' <summary>
    ''' DimK is the offset toward negative X shared by all conduits and cable ports. The port
    ''' evaluations repeat the same -K the conduit cylinders use, so the two stay aligned.
    ''' </summary>
    <InputDouble(10, "DimK", "K", 0.08255)>
    Public DimK As InputDouble
    ''' <summary>
    ''' DimL places the outer conduits and ports 1, 2, 5 and 6 at y = -L and y = +L. The middle pair
    ''' sits at y = 0.
    ''' </summary>
    <InputDouble(11, "DimL", "L", 0.0762)>
    Public DimL As InputDouble
    ''' <summary>
    ''' DimM shifts the second body box start and the Mount1 and Mount2 frames by M - G along X. Its
    ''' default equals DimG's default, so that offset is zero unless one of them is edited.
    ''' </summary>
    <InputDouble(12, "DimM", "G", 0.277368)>
    Public DimM As InputDouble
    ''' <summary>
    ''' DimP lifts the small cylinder and the second prism to z = P - B/2. With defaults that is
    ''' 0.742442 - 0.52705 = 0.215392.
    ''' </summary>
    <InputDouble(13, "DimP", "P", 0.742442)>
    Public DimP As InputDouble
    ''' <summary>
    ''' DimV moves only the middle conduit and ports 3 and 4 along X, to x = V - K. With defaults
    ''' that is 0.031242 - 0.08255 = -0.051308.
    ''' </summary>
    <InputDouble(14, "DimV", "Conduit Entry Vertical Distance", 0.031242)>
    Public DimV As InputDouble
    ''' <summary>
    ''' Output 1 is the datum shape. CreateDatumPoint1 and EvaluateDatumPoint1 create it and keep it
    ''' at the parent origin.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' CablePort1 to CablePort6 hold the port objects made by CreateCablePortN and re-placed by
    ''' EvaluateCablePortN. Odd-numbered ports sit at z = +B/2, and each even-numbered one has the
    ''' same X and Y at z = -B/2.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput
    <AssemblyOutput(5, "CablePort4")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort4 As AssemblyOutput
    <AssemblyOutput(6, "CablePort5")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort5 As AssemblyOutput
    <AssemblyOutput(7, "CablePort6")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort6 As AssemblyOutput
    ''' <summary>
    ''' Every shape made in ConstructOutputs goes into this aspect's Outputs under a fixed key. A
    ''' guarded shape whose size is not positive is never assigned, so its key is not written on
    ''' that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Builds a placement matrix from a translation and Euler angles in radians. It forms the
    ''' half-angle quaternion for turns about Z, then Y, then X, converts it to a rotation matrix
    ''' and writes the translation into elements 12 to 14. Every call in this class has at most one
    ''' non-zero angle, so the order in which the turns combine never matters here.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' m and n are the sine and cosine of half the Y angle, and o and p are the same for half
        ' the Z angle. The quaternion form works with half angles, so a full turn of π enters as
        ' π/2.
        Dim m As Double = System.Math.Sin((eulerAngles.Y / 2))
        Dim n As Double = System.Math.Cos((eulerAngles.Y / 2))
        Dim o As Double = System.Math.Sin((eulerAngles.Z / 2))
        Dim p As Double = System.Math.Cos((eulerAngles.Z / 2))

        ' q and r are the sine and cosine of half the X angle.
        Dim q As Double = System.Math.Sin((eulerAngles.X / 2))
        Dim r As Double = System.Math.Cos((eulerAngles.X / 2))

        ' s and t are products shared by all four quaternion parts below, so they are computed
        ' once.
        Dim s As Double = (n * p)
        Dim t As Double = (m * o)

        ' u, v and w are the X, Y and Z parts of the rotation quaternion and x is its scalar part.
        ' For angles (0, π, 0): m=1, n=0, o=0, p=1, q=0, r=1, which gives u=0, v=1, w=0, x=0, a
        ' half turn about Y.
        Dim u As Double = ((q * s) - (r * t))
        Dim v As Double = (((r * m) * p) + ((q * n) * o))
        Dim w As Double = (((r * n) * o) - ((q * m) * p))
        Dim x As Double = ((r * s) + (q * t))

        ' Elements 0 to 2 receive the image of the unit X direction under the rotation. For (0, π,
        ' 0) they come out as (-1, 0, 0), and for (0, π/2, 0) as (0, 0, -1).
        Dim transformMatrix As Matrix4X4 = New Matrix4X4
        transformMatrix.SetIndexValue(0, ((x * x) + (u * u) - (v * v) - (w * w)))
        ' Off-diagonal terms are twice products of quaternion parts. Elements 1 and 4 differ only
        ' in the sign of the 2xw term, which keeps the rotation part orthogonal.
        transformMatrix.SetIndexValue(1, (2 * u * v) + (2 * x * w))
        transformMatrix.SetIndexValue(2, (2 * u * w) - (2 * x * v))
        ' Elements 3, 7 and 11 stay 0 and element 15 is 1, so the matrix is a plain rotation plus
        ' translation with no projective part.
        transformMatrix.SetIndexValue(3, 0)

        ' Elements 4 to 6 are the image of unit Y. For -π/2 about Z (o=-0.7071, p=0.7071, so
        ' w=-0.7071, x=0.7071) they are (1, 0, 0), while elements 0 to 2 become (0, -1, 0).
        transformMatrix.SetIndexValue(4, (2 * u * v) - (2 * x * w))
        ' For the half turn about Y, element 5 is 0 - 0 + 1 - 0 = 1 and elements 0 and 10 are -1.
        ' Y is kept while X and Z are flipped.
        transformMatrix.SetIndexValue(5, (x * x) - (u * u) + (v * v) - (w * w))
        transformMatrix.SetIndexValue(6, (2 * v * w) + (2 * x * u))
        transformMatrix.SetIndexValue(7, 0)

        ' Elements 8 to 10 are the image of unit Z. For (0, π/2, 0) they are (1, 0, 0): the same
        ' quarter turn that sends X to -Z sends Z to +X.
        transformMatrix.SetIndexValue(8, (2 * u * w) + (2 * x * v))
        transformMatrix.SetIndexValue(9, (2 * v * w) - (2 * x * u))
        transformMatrix.SetIndexValue(10, (x * x) - (u * u) - (v * v) + (w * w))
        transformMatrix.SetIndexValue(11, 0)

        ' The translation goes into elements 12 to 14. The rotation therefore turns a shape about
        ' its own local origin, and the shape is then moved to this point.
        transformMatrix.SetIndexValue(12, translation.X)
        transformMatrix.SetIndexValue(13, translation.Y)
        transformMatrix.SetIndexValue(14, translation.Z)
        transformMatrix.SetIndexValue(15, 1)

        ' With all angles zero, n = p = r = 1 gives x = 1 and u = v = w = 0. Elements 0, 5 and 10
        ' become 1 and the other rotation terms 0, so the result is the identity plus the
        ' translation.
        Return transformMatrix
    End Function

    ' ---------------------------------------------------------------
    ' Module:  ConstructOutputs
    ' Purpose: All outputs are defined here
    ' ---------------------------------------------------------------
    Protected Overrides Sub ConstructOutputs()

        ' The Catch rethrows with a bare Throw, which keeps the original stack trace, so any
        ' geometry failure reaches the caller unchanged.
        Try
            ' One helper creates every cylinder and trapezoid. Its active matrix is reset to a
            ' fresh Matrix4X4 before each shape so nothing carries over between shapes, and the
            ' real placement is applied afterwards through Transform.
            Dim symbolGeometryHelper As New SymbolGeometryHelper
            ' tempGeometry is reused for every shape. Each shape is stored under its output key
            ' before the variable is overwritten by the next one.
            Dim tempGeometry As Geometry3d
            ' symbolMatrix is the common parent frame for the body, bars, head, conduits and
            ' prisms. It is set to the identity below, so multiplying by it leaves each local
            ' placement unchanged.
            Dim symbolMatrix As New Matrix4X4
            Dim tempMatrix As New Matrix4X4
            ' Mount1Matrix to Mount4Matrix are the parent frames of the four mount-plate groups.
            ' The groups repeat the same local transforms and differ only in which of these frames
            ' multiplies them.
            Dim Mount1Matrix As New Matrix4X4
            Dim Mount2Matrix As New Matrix4X4
            Dim Mount3Matrix As New Matrix4X4
            Dim Mount4Matrix As New Matrix4X4

            Dim translation As Vector = New Vector(0, 0, 0)
            Dim eulerAngles As Vector = New Vector(0, 0, 0)
            ' Zero translation and zero angles make symbolMatrix the identity (x = 1, u = v = w =
            ' 0 in GetTransformationMatrix).
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)

            'Body
            If (DimG.Value * 0.2) > 0 Then
                ' First body box: a C-tall, E-wide rectangle in the local YZ plane is projected
                ' along local +X by 0.2G. The half turn about Y sends it toward -X, so it runs
                ' from x = -0.5G to x = -0.7G (defaults -0.138684 to -0.194158).
                translation = New Vector(-DimG.Value * 0.5, 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                ' translation and eulerAngles are reassigned for every shape, so each call builds
                ' a fresh local placement; only symbolMatrix is shared.
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                ' The parent frame is on the left and the local placement on the right, so the
                ' local transform acts on the shape first and then symbolMatrix places the result.
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                ' The five positions trace a rectangle in the plane x = 0 centred on the origin,
                ' and the last point repeats the first so the outline is closed before it is
                ' projected.
                PositionCollection.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                PositionCollection.Add(New Position(0, DimE.Value / 2, -DimC.Value / 2, False))
                PositionCollection.Add(New Position(0, DimE.Value / 2, DimC.Value / 2, False))
                PositionCollection.Add(New Position(0, -DimE.Value / 2, DimC.Value / 2, False))
                PositionCollection.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))

                ' Projection3d sweeps the outline along local +X by the given length. The guard
                ' above tests this same length, so a zero or negative extrusion is never built.
                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                tempGeometry.Transform(tempMatrix)
                ' Output keys are fixed strings, and the aspect receives each shape only under the
                ' exact key written here.
                SimplePhysical.Outputs("Box1") = tempGeometry
            End If

            ' The guard is this box's extrusion length, 0.4G + M - G. It is positive only when the
            ' box start, M - 1.1G, lies on the +X side of -0.5G.
            If (DimG.Value * 0.4 + DimM.Value - DimG.Value) > 0 Then
                ' Box2 starts at x = M - 1.1G and, turned by π about Y, extends toward -X by 0.4G
                ' + M - G. It therefore ends at x = -0.5G, where Box1 begins, for any M. With
                ' defaults it spans -0.027737 to -0.138684.
                translation = New Vector(-DimG.Value + DimM.Value - DimG.Value * 0.1, 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                ' The profile is 0.8E across Y and 2B - A across Z. With defaults that is 0.358648
                ' by 1.012952, narrower than Box1 in Y.
                PositionCollection.Add(New Position(0, -(DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                PositionCollection.Add(New Position(0, DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                PositionCollection.Add(New Position(0, DimE.Value * 0.8 / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                PositionCollection.Add(New Position(0, -(DimE.Value * 0.8) / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                PositionCollection.Add(New Position(0, -(DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimG.Value * 0.4 + DimM.Value - DimG.Value, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Box2") = tempGeometry
            End If
            'Stability Bars
            If (DimG.Value * 0.2) > 0 Then
                ' First stability bar. The -π/2 turn about Z sends local X to -Y and local Y to
                ' +X. The 0.25G side therefore lies along X, centred at x = -0.625G (from -0.5G to
                ' -0.75G), and the 0.2G extrusion runs from y = 0.5F toward the centre.
                translation = New Vector(-DimG.Value * 0.25 / 2 - DimG.Value * 0.5, DimF.Value * 0.5, DimC.Value * 0.35)
                eulerAngles = New Vector(0, 0, -System.Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                ' The profile is 0.25G by 0.15C, which with defaults is 0.069342 by 0.1624965.
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.25 / 2, -(DimC.Value * 0.15) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.25) / 2, DimC.Value * 0.15 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Box3") = tempGeometry
            End If
            If (DimG.Value * 0.2) > 0 Then
                ' The second bar mirrors the first across z = 0. Everything is identical except z
                ' = -0.35C instead of +0.35C (defaults ±0.379159).
                translation = New Vector(-DimG.Value * 0.25 / 2 - DimG.Value * 0.5, DimF.Value * 0.5, -DimC.Value * 0.35)
                eulerAngles = New Vector(0, 0, -System.Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.25 / 2, -(DimC.Value * 0.15) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.25) / 2, DimC.Value * 0.15 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.25) / 2, -(DimC.Value * 0.15) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Box4") = tempGeometry
            End If
            'Head
            If (DimE.Value * 0.3) > 0 Then
                ' Head box at y = -0.5F: the +π/2 turn about Z sends local X to +Y, so the 0.3E
                ' extrusion runs from y = -0.5F toward the centre. Its 0.1G by 3(A - B) face is
                ' centred at x = -0.05G and z = 0.2A.
                translation = New Vector(-DimG.Value * 0.1 / 2, -DimF.Value * 0.5, DimA.Value * 0.2)
                eulerAngles = New Vector(0, 0, System.Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                ' With defaults the face is 0.0277368 by 3 × 0.041148 = 0.123444, and the
                ' extrusion is 0.3 × 0.44831 = 0.134493.
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.1) / 2, -((DimA.Value - DimB.Value) * 3) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.1 / 2, -((DimA.Value - DimB.Value) * 3) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.1) / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.1) / 2, -((DimA.Value - DimB.Value) * 3) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimE.Value * 0.3, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Box5") = tempGeometry
            End If
            If (DimE.Value * 0.3) > 0 Then
                ' This box mirrors Box5 across y = 0. It starts at y = +0.5F, and the -π/2 turn
                ' points its extrusion toward -Y, so the two head boxes face each other; with
                ' defaults each runs 0.134493 inward from ±0.257556.
                translation = New Vector(-DimG.Value * 0.1 / 2, DimF.Value * 0.5, DimA.Value * 0.2)
                eulerAngles = New Vector(0, 0, -System.Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.1) / 2, -((DimA.Value - DimB.Value) * 3) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.1 / 2, -((DimA.Value - DimB.Value) * 3) / 2, False))
                PositionCollection.Add(New Position(0, DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.1) / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                PositionCollection.Add(New Position(0, -(DimG.Value * 0.1) / 2, -((DimA.Value - DimB.Value) * 3) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimE.Value * 0.3, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Box6") = tempGeometry
            End If
            ' The guard and the cylinder length are the same value, (F - E)/2 + 0.1E. With
            ' defaults that is 0.033401 + 0.044831 = 0.078232.
            If ((DimF.Value - DimE.Value) / 2 + DimE.Value * 0.1) > 0 Then
                ' The cylinder is placed at x = 0.025C - 0.5G, y = -0.5F, z = P - B/2. The second
                ' prism uses the same X and Z.
                translation = New Vector(DimC.Value * 0.05 / 2 - DimG.Value * 0.5, -DimF.Value * 0.5, -DimB.Value * 0.5 + DimP.Value)
                eulerAngles = New Vector(0, 0, System.Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' The second argument is C × 0.05 / 2 (default 0.0270828) and the third is the
                ' guarded length.
                tempGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimC.Value * 0.05 / 2, (DimF.Value - DimE.Value) / 2 + DimE.Value * 0.1)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Cylinder1") = tempGeometry
            End If
            'Conduit
            If (DimB.Value) > 0 Then
                ' The outer conduit at (-K, -L, B/2) uses the same π/2 turn about Y as CablePort1,
                ' so it shares that port's placement. Its length B equals the distance to
                ' CablePort2 at z = -B/2.
                translation = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' With defaults the size is J/2 = 0.0381 and the length is B = 1.0541.
                tempGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Cylinder2") = tempGeometry
            End If
            If (DimB.Value) > 0 Then
                ' The middle conduit shares its placement with CablePort3, at x = V - K and y = 0.
                translation = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' J / 2 / 2 evaluates left to right as J / 4, half the outer conduits' value
                ' (default 0.01905).
                tempGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Cylinder3") = tempGeometry
            End If
            If (DimB.Value) > 0 Then
                ' This conduit mirrors Cylinder2 at y = +L and matches CablePort5's placement.
                translation = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = symbolMatrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                tempGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Cylinder4") = tempGeometry
            End If

            ' Simplified Physical Representation
            Dim bCapped As Boolean = True
            ' The two prisms have no guard, so both keys are written on every run. The first is
            ' placed at x = -0.7G, the end of Box1, with a half turn about Y.
            translation = New Vector(-DimG.Value * 0.7, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            tempMatrix = GetTransformationMatrix(translation, eulerAngles)
            tempMatrix = symbolMatrix * tempMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            ' The trapezoid sizes are 0.7E, 2B - A, 0.6E, 0.9C and 0.3G, followed by the capping
            ' flag. With defaults they are 0.313817, 1.012952, 0.268986, 0.974979 and 0.0832104.
            tempGeometry = symbolGeometryHelper.CreateTrapezoid(Me.OccurrenceConnection, DimE.Value * 0.7, DimB.Value - (DimA.Value - DimB.Value), DimE.Value * 0.6, DimC.Value * 0.9, DimG.Value * 0.3, bCapped)
            ' The extra matrix has a single 1 in each row and column of its 3x3 part and no
            ' translation, so it cycles the three axes. As the right-hand factor it reorients the
            ' trapezoid's own axes before tempMatrix places it.
            tempGeometry.Transform(tempMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("TruncatedRectangularPrism1") = tempGeometry

            bCapped = True
            ' The second prism shares Cylinder1's X and Z. Its Y is -0.5F + (F - E)/4, which with
            ' defaults is -0.257556 + 0.0167005 = -0.2408555.
            translation = New Vector(DimC.Value * 0.05 / 2 - DimG.Value * 0.5, -DimF.Value * 0.5 - (DimE.Value - DimF.Value) / 4, -DimB.Value * 0.5 + DimP.Value)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            tempMatrix = GetTransformationMatrix(translation, eulerAngles)
            tempMatrix = symbolMatrix * tempMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            ' The sizes are (F - E)/2, 0.025C, (F - E)/2, 0.05C and 0.5G + 0.025C. With defaults
            ' they are 0.033401, 0.0270828, 0.033401, 0.0541655 and 0.1657668.
            tempGeometry = symbolGeometryHelper.CreateTrapezoid(Me.OccurrenceConnection, (DimF.Value - DimE.Value) / 2, DimC.Value * 0.05 / 2, (DimF.Value - DimE.Value) / 2, DimC.Value * 0.05, DimG.Value * 0.5 + DimC.Value * 0.05 / 2, bCapped)
            ' This applies the same axis permutation as the first prism.
            tempGeometry.Transform(tempMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("TruncatedRectangularPrism2") = tempGeometry
            'Mount Plates
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            ' The Mount1 frame is a pure translation to x = M - G (0 with defaults) with no
            ' rotation. Its three boxes keep their local +Z placement.
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            ' The guard is Box1's extrusion length, 0.15A - (A - B), which is positive only while
            ' A - B is below 0.15A. With defaults it is 0.164287 - 0.041148 = 0.123139.
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0 Then
                ' π/2 about Y sends local X to -Z and local Z to +X. Box1 is pushed down from z =
                ' B - A/2, the top of Box2's outline (default 0.506476). With length 0.15A - (A -
                ' B) it ends at exactly z = 0.35A (default 0.383337), level with Boxes 2 and 3.
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                ' Only the parent frame changes between the four groups. The local transforms and
                ' profiles that follow are repeated unchanged in each group.
                tempMatrix = Mount1Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                ' Box1's face is 3(A - B) across Y (default 0.123444) and 0.1G along X, centred at
                ' x = -0.05G within the frame, so it spans the full width of the group.
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount1Box1") = tempGeometry
            End If
            ' Boxes 2 and 3 are strips (A - B) wide that start at z = 0.5A and drop 0.15A to
            ' 0.35A. The guard is again their length.
            If (DimA.Value * 0.15) > 0 Then
                ' The Y centre works out to 0.5D + (A - B), because -(A - B)/2 + 1.5(A - B) = +(A
                ' - B). This strip therefore covers the outer third of Box1's width on the +Y
                ' side.
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount1Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount1Box2") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                ' Here (A - B)/2 - 1.5(A - B) = -(A - B), which puts Box3 on the outer third on
                ' the -Y side, mirroring Box2 about y = 0.5D.
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount1Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount1Box3") = tempGeometry
            End If
            ' The Mount2 frame is Mount1's shifted -D in Y. Its boxes, still at local y = 0.5D,
            ' land at y = -0.5D.
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount2Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount2Box1") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount2Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount2Box2") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount2Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount2Box3") = tempGeometry
            End If
            ' The Mount3 frame adds a half turn about Y, which negates X and Z. The same boxes
            ' appear between z = -0.35A and z = -0.5A, and their local x = -0.05G becomes +0.05G
            ' before the -0.1G shift. With defaults the group lines up in X with Mount1 and
            ' mirrors it across z = 0.
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount3Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount3Box1") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount3Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount3Box2") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount3Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount3Box3") = tempGeometry
            End If
            ' Mount4 combines Mount3's half turn with Mount2's -D shift in Y, mirroring Mount2
            ' across z = 0.
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount4Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount4Box1") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount4Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount4Box2") = tempGeometry
            End If
            If (DimA.Value * 0.15) > 0 Then
                translation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                eulerAngles = New Vector(0, System.Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, eulerAngles)
                tempMatrix = Mount4Matrix * tempMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PositionCollection As Collection(Of Position) = New Collection(Of Position)
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))
                PositionCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                PositionCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimG.Value * 0.1) / 2, False))

                tempGeometry = New Projection3d(New LineString3d(PositionCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                tempGeometry.Transform(tempMatrix)
                SimplePhysical.Outputs("Mount4Box3") = tempGeometry
            End If
            'Projected Model Representation
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            symbolMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            Mount2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount3Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            Mount4Matrix = GetTransformationMatrix(translation, eulerAngles)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ' ---------------------------------------------------------------
    ' Module:  EvaluateAssembly
    ' Purpose: Evaluate code executed each time object is edited
    ' ---------------------------------------------------------------

    Public Overrides Sub EvaluateAssembly()
        ' _equipment is assigned before any output is handled because every CreateCablePortN and
        ' EvaluateCablePortN reads its Part and Matrix. If the occurrence is not an Equipment, the
        ' DirectCast throws and the Catch rethrows it.
        Try
            ' Place code here that needs to run when the assembly is edited.
            _equipment = DirectCast(Occurrence, Equipment)

            ' Get the cached outputs:
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If DatumPoint1.Output Is Nothing Then
                    ' The new datum is created and evaluated in one step, so a freshly connected
                    ' output already has its position.
                    DatumPoint1.Output = CreateDatumPoint1()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' Outputs the user has taken control of keep their placement; only
                    ' system-controlled ones are re-placed on each edit.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Each cable port follows the datum point's logic. A user-deleted port is skipped, a
            ' missing one is built from the current dimensions, and an existing system-controlled
            ' one is moved to match them.
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If CablePort1.Output Is Nothing Then
                    ' CreateCablePort1 both builds and places the port, so this branch needs no
                    ' separate evaluate call.
                    CablePort1.Output = CreateCablePort1()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    ' Re-running the evaluation is what carries edits of K, L, B or a moved
                    ' equipment into the port's location.
                    EvaluateCablePort1(CablePort1.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Port 2 has the same X and Y as port 1 and sits at z = -B/2.
            If Not Me.CablePort2.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Port 3 uses x = V - K and y = 0, the middle conduit's position.
            If Not Me.CablePort3.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            ' Port 4 matches port 3 in X and Y and sits at z = -B/2.
            If Not Me.CablePort4.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(CablePort4.Output) Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If

            ' Port 5 is the +Y counterpart of port 1, at y = +L.
            If Not Me.CablePort5.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(CablePort5.Output) Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If

            ' Port 6 matches port 5 in X and Y and sits at z = -B/2.
            If Not Me.CablePort6.HasBeenDeletedByUser Then
                ' Does output already have an underlying BO connected to it? 
                ' If not then the BO from the cache needs to be connected to the output
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                    ' If already connected to output then evaluate its geometry:
                ElseIf Not IsBehaviorControlledByUser(CablePort6.Output) Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                ' Now that the Output has been (re)created, set the 'CanDeleteIndependently'
                ' flag depending on if it is being controlled by user or not.
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If

            ' Call EvaluateWeightCG Method
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' ----------------------------
    ' EBMB_K_CablePort1
    ' ----------------------------
    Private Function CreateCablePort1() As BusinessObject

        ' The port is built from the equipment's part number, its own index (1 here, up to 6 for
        ' CablePort6), the owning equipment and a False flag.
        Dim oCablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        Dim businessObject As BusinessObject = oCablePort
        ' Calling the evaluate method before returning means creation and later edits share a
        ' single placement path.
        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Places port 1 in model coordinates. The local transform, offset (-K, -L, B/2) with a π/2
    ''' turn about Y, is multiplied onto the equipment's current matrix. With defaults and an
    ''' identity equipment matrix the location is (-0.08255, -0.0762, 0.52705).
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)

        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)
        oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0, System.Math.PI / 2, 0)
        ' The equipment's matrix is read on each call, so moving or rotating the equipment moves
        ' the port on the next evaluation.
        Dim BaseMatrix As Matrix4X4 = _equipment.Matrix
        Dim TransformMatrix As Matrix4X4 = GetTransformationMatrix(translation, eulerAngles)
        ' The equipment matrix is on the left and the local transform on the right, so the offset
        ' is measured along the equipment's axes, not the model's.
        Dim tempmatrix As Matrix4X4 = BaseMatrix * TransformMatrix
        ' Origin is the translation part of the product: the local offset mapped through the
        ' equipment placement.
        oCablePort.Location = tempmatrix.Origin
        ' The local π/2 turn about Y sends X to (0, 0, -1), so the normal is the equipment's -Z
        ' direction. All six ports use this same turn, so they share that normal whether they sit
        ' at z = +B/2 or z = -B/2.
        oCablePort.NormalVector = tempmatrix.XAxis

    End Sub

    ' ----------------------------
    ' EBMB_K_CablePort2
    ' ----------------------------
    Private Function CreateCablePort2() As BusinessObject

        ' Index 2 marks this port within the part.
        Dim oCablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = Me.CablePort2.Output

        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Same as port 1 except z = -B/2. With defaults and an identity equipment matrix the location
    ''' is (-0.08255, -0.0762, -0.52705).
    ''' </summary>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)

        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)
        oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(-DimK.Value, -DimL.Value, -DimB.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0, System.Math.PI / 2, 0)
        Dim BaseMatrix As Matrix4X4 = _equipment.Matrix
        Dim TransformMatrix As Matrix4X4 = GetTransformationMatrix(translation, eulerAngles)
        Dim tempmatrix As Matrix4X4 = BaseMatrix * TransformMatrix
        oCablePort.Location = tempmatrix.Origin
        oCablePort.NormalVector = tempmatrix.XAxis

    End Sub

    ' ----------------------------
    ' EBMB_K_CablePort3
    ' ----------------------------
    Private Function CreateCablePort3() As BusinessObject

        ' Index 3 marks this port within the part.
        Dim oCablePort As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = Me.CablePort3.Output

        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort3(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Port 3 sits at x = V - K (default -0.051308), y = 0, z = +B/2, matching Cylinder3.
    ''' </summary>
    Private Sub EvaluateCablePort3(businessObject As BusinessObject)

        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)
        oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0, System.Math.PI / 2, 0)
        Dim BaseMatrix As Matrix4X4 = _equipment.Matrix
        Dim TransformMatrix As Matrix4X4 = GetTransformationMatrix(translation, eulerAngles)
        Dim tempmatrix As Matrix4X4 = BaseMatrix * TransformMatrix
        oCablePort.Location = tempmatrix.Origin
        oCablePort.NormalVector = tempmatrix.XAxis

    End Sub

    ' ----------------------------
    ' EBMB_K_CablePort4
    ' ----------------------------
    Private Function CreateCablePort4() As BusinessObject

        ' Index 4 marks this port within the part.
        Dim oCablePort As New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = Me.CablePort4.Output

        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort4(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Same as port 3 but at z = -B/2.
    ''' </summary>
    Private Sub EvaluateCablePort4(businessObject As BusinessObject)

        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)
        oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(-DimK.Value + DimV.Value, 0, -DimB.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0, System.Math.PI / 2, 0)
        Dim BaseMatrix As Matrix4X4 = _equipment.Matrix
        Dim TransformMatrix As Matrix4X4 = GetTransformationMatrix(translation, eulerAngles)
        Dim tempmatrix As Matrix4X4 = BaseMatrix * TransformMatrix
        oCablePort.Location = tempmatrix.Origin
        oCablePort.NormalVector = tempmatrix.XAxis

    End Sub

    ' ----------------------------
    ' EBMB_K_CablePort5
    ' ----------------------------
    Private Function CreateCablePort5() As BusinessObject

        ' Index 5 marks this port within the part.
        Dim oCablePort As New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = Me.CablePort5.Output

        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort5(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Port 5 sits at (-K, +L, +B/2), the +Y mirror of port 1; with defaults (-0.08255, 0.0762,
    ''' 0.52705).
    ''' </summary>
    Private Sub EvaluateCablePort5(businessObject As BusinessObject)

        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)
        oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0, System.Math.PI / 2, 0)
        Dim BaseMatrix As Matrix4X4 = _equipment.Matrix
        Dim TransformMatrix As Matrix4X4 = GetTransformationMatrix(translation, eulerAngles)
        Dim tempmatrix As Matrix4X4 = BaseMatrix * TransformMatrix
        oCablePort.Location = tempmatrix.Origin
        oCablePort.NormalVector = tempmatrix.XAxis

    End Sub

    ' ----------------------------
    ' EBMB_K_CablePort6
    ' ----------------------------
    Private Function CreateCablePort6() As BusinessObject

        ' Index 6 marks this port within the part.
        Dim oCablePort As New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = Me.CablePort6.Output

        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort6(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Port 6 sits at (-K, +L, -B/2), completing the outer pair on the +Y side.
    ''' </summary>
    Private Sub EvaluateCablePort6(businessObject As BusinessObject)

        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)
        oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(-DimK.Value, DimL.Value, -DimB.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0, System.Math.PI / 2, 0)
        Dim BaseMatrix As Matrix4X4 = _equipment.Matrix
        Dim TransformMatrix As Matrix4X4 = GetTransformationMatrix(translation, eulerAngles)
        Dim tempmatrix As Matrix4X4 = BaseMatrix * TransformMatrix
        oCablePort.Location = tempmatrix.Origin
        oCablePort.NormalVector = tempmatrix.XAxis
    End Sub

    ' Datum Point for the Equipment Body.
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum shape is registered under the name DatumPoint1 at the local origin.
        ' EvaluateDatumPoint1 then sets its position again.
        Dim Location As Position = New Position(0, 0, 0)
        Dim datumgeom As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), Location, False)
        Dim businessObject As BusinessObject = datumgeom
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Re-anchors the datum to the parent's origin on every evaluation. The location is fixed at
    ''' (0, 0, 0), so no dimension input moves it.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)

        Dim datumgeom As GenericShape = DirectCast(businessObject, GenericShape)
        '' SET THE POSITION
        Dim Location As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumgeom, Location)
    End Sub

    ''' <summary>
    ''' Wraps Math.Atan: the result is in radians between -π/2 and π/2, and a NaN input gives NaN.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    ''' <summary>
    ''' Value holder that copies a PipePortDef's settings into public fields at construction and
    ''' keeps no reference to the definition afterwards.
    ''' </summary>
    Private Class PipingPort
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        ''' <summary>
        ''' Filled from FlangeProjectionOrSocketOffset only for termination class 5; otherwise it is
        ''' 0.
        ''' </summary>
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Long
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        ''' <summary>
        ''' Holds only the numeric NPD size; its unit is kept separately in NPDUnitType.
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
        ''' <summary>
        ''' Filled from SeatingOrGrooveOrSocketDepth only for termination class 5; otherwise it is
        ''' 0.
        ''' </summary>
        Public SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Long
        Public TerminationSubClass As Long
        Public WallThicknessOrGrooveSetback As Double

        ''' <summary>
        ''' Copies every property in one pass. FlangeProjection and SeatingDepth are the only fields
        ''' whose values depend on a condition.
        ''' </summary>
        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Termination class 5 is the only case that fills FlangeProjection and SeatingDepth
            ' from the definition. The raw offset and depth fields are copied regardless, so both
            ' forms stay available.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                ' Any other class leaves both fields at 0 instead of taking the definition's
                ' values.
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD and NPDUnitType are taken from the Size and Units of the definition's NPD.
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
    ''' ICustomWeightCG entry point. EvaluateAssembly calls it with the occurrence after every port
    ''' has been handled.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
End Class
