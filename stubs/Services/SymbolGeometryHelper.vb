' Stand-in for the CAD host's API: the helper that builds solids in local coordinates and maps them
' by its active matrix. The local conventions follow the worked numbers in the symbols' comments.

Namespace Ingr.SP3D.Common.Middle.Services

    Public Class OccurrenceConnection
    End Class

    Public Class SymbolGeometryHelper
        Private _activeMatrix As New Matrix4X4()

        Public Sub SetActiveMatrix(matrix As Matrix4X4)
            _activeMatrix = matrix
        End Sub

        ''' <summary>Runs along local +X from the origin for length.</summary>
        Public Function CreateCylinder(connection As OccurrenceConnection, radius As Double, length As Double) As Cylinder3d
            Return Placed(Frustum(New Cylinder3d(), radius, radius, length, 0))
        End Function

        ''' <summary>
        ''' Runs along local +X: bottomRadius at the origin, topRadius at X = height, with the top's
        ''' centre moved offset along local +Y.
        ''' </summary>
        Public Function CreateEccentricCone(connection As OccurrenceConnection, bottomRadius As Double, topRadius As Double, height As Double, offset As Double) As Projection3d
            Return Placed(Frustum(New Projection3d(), bottomRadius, topRadius, height, offset))
        End Function

        ''' <summary>
        ''' Half an ellipsoid: the rim of radius at the origin across local X, the crown at X = depth.
        ''' The third size equals the depth in every call and leaves the bounds alone.
        ''' </summary>
        Public Function CreateEllipticalDish(connection As OccurrenceConnection, radius As Double, depth As Double, secondDepth As Double) As Revolution3d
            Dim profile As New Collection(Of Position)
            For i = 0 To 90
                profile.Add(New Position(depth * Math.Sin(i * Math.PI / 180), radius * Math.Cos(i * Math.PI / 180), 0))
            Next
            Return Placed(New Revolution3d(New LineString3d(profile), New Vector(1, 0, 0), New Position(0, 0, 0), 2 * Math.PI, True))
        End Function

        ''' <summary>
        ''' A section xSize0 (along local X) by ySize0 (along Y) at the origin and xSize1 by ySize1
        ''' at Z = height, both centred on the Z axis.
        ''' </summary>
        Public Function CreateTrapezoid(connection As OccurrenceConnection, xSize0 As Double, ySize0 As Double, xSize1 As Double, ySize1 As Double, height As Double, capped As Boolean) As Projection3d
            Dim shape As New Projection3d()
            For Each sx In {-0.5, 0.5}
                For Each sy In {-0.5, 0.5}
                    shape.Points.Add(New Position(sx * xSize0, sy * ySize0, 0))
                    shape.Points.Add(New Position(sx * xSize1, sy * ySize1, height))
                Next
            Next
            Return Placed(shape)
        End Function

        ''' <summary>
        ''' The tube of minorRadius about an arc of majorRadius that starts at the origin heading
        ''' along local +X and bends toward +Y through sweep radians, about (0, majorRadius, 0).
        ''' </summary>
        Public Function CreateCircularTorus(connection As OccurrenceConnection, majorRadius As Double, minorRadius As Double, sweep As Double) As Revolution3d
            Return Placed(New Revolution3d(New LineString3d(Circle(0, 0, minorRadius)), New Vector(0, 0, 1), New Position(0, majorRadius, 0), sweep, True))
        End Function

        ''' <summary>The circle of radius about (x, y, 0) in the plane across local X, per degree.</summary>
        Private Shared Function Circle(x As Double, y As Double, radius As Double) As Collection(Of Position)
            Dim points As New Collection(Of Position)
            For i = 0 To 359
                points.Add(New Position(x, y + radius * Math.Cos(i * Math.PI / 180), radius * Math.Sin(i * Math.PI / 180)))
            Next
            Return points
        End Function

        Private Shared Function Frustum(Of T As Geometry3d)(shape As T, radius0 As Double, radius1 As Double, length As Double, offset As Double) As T
            shape.Points.AddRange(Circle(0, 0, radius0))
            shape.Points.AddRange(Circle(length, offset, radius1))
            Return shape
        End Function

        Private Function Placed(Of T As Geometry3d)(shape As T) As T
            shape.Transform(_activeMatrix)
            Return shape
        End Function
    End Class

End Namespace
