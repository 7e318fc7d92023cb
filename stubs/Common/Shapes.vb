' Stand-in for the CAD host's API: the shapes that the symbols build. Each keeps the points that
' bound it (see Geometry3d).

Namespace Ingr.SP3D.Common.Middle

    Public Interface ICurve
    End Interface

    ''' <summary>A polyline through the given points.</summary>
    Public Class LineString3d
        Inherits Geometry3d
        Implements ICurve

        Public Sub New(points As Collection(Of Position))
            Me.Points.AddRange(points)
        End Sub
    End Class

    ''' <summary>The profile extruded along the direction (normalised) by length.</summary>
    Public Class Projection3d
        Inherits Geometry3d

        Public Sub New(profile As ICurve, direction As Vector, length As Double, capped As Boolean)
            Dim scale As Double = length / Math.Sqrt(direction.X * direction.X + direction.Y * direction.Y + direction.Z * direction.Z)
            Dim profilePoints As List(Of Position) = DirectCast(profile, Geometry3d).Points
            Points.AddRange(profilePoints)
            For Each p In profilePoints
                Points.Add(New Position(p.X + direction.X * scale, p.Y + direction.Y * scale, p.Z + direction.Z * scale))
            Next
        End Sub

        ''' <summary>For the helper's solids that come back typed as a projection; it adds their points.</summary>
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' The profile swept by angle (radians, right-handed) about the axis through centre, sampled
    ''' about every degree.
    ''' </summary>
    Public Class Revolution3d
        Inherits Geometry3d

        Public Sub New(profile As LineString3d, axis As Vector, centre As Position, angle As Double, capped As Boolean)
            Dim size As Double = Math.Sqrt(axis.X * axis.X + axis.Y * axis.Y + axis.Z * axis.Z)
            Dim kx As Double = axis.X / size, ky As Double = axis.Y / size, kz As Double = axis.Z / size
            Dim steps As Integer = Math.Max(1, CInt(Math.Abs(angle) * 180 / Math.PI))
            For i = 0 To steps
                Dim c As Double = Math.Cos(angle * i / steps), s As Double = Math.Sin(angle * i / steps)
                For Each p In profile.Points
                    ' Rodrigues' rotation of p - centre about the unit axis k.
                    Dim vx As Double = p.X - centre.X, vy As Double = p.Y - centre.Y, vz As Double = p.Z - centre.Z
                    Dim along As Double = (kx * vx + ky * vy + kz * vz) * (1 - c)
                    Points.Add(New Position(centre.X + vx * c + (ky * vz - kz * vy) * s + kx * along,
                                            centre.Y + vy * c + (kz * vx - kx * vz) * s + ky * along,
                                            centre.Z + vz * c + (kx * vy - ky * vx) * s + kz * along))
                Next
            Next
        End Sub
    End Class

    ''' <summary>The surface between two curves.</summary>
    Public Class Ruled3d
        Inherits Geometry3d

        Public Sub New(first As ICurve, second As ICurve, capped As Boolean)
            Points.AddRange(DirectCast(first, Geometry3d).Points)
            Points.AddRange(DirectCast(second, Geometry3d).Points)
        End Sub
    End Class

    ''' <summary>What SymbolGeometryHelper.CreateCylinder returns.</summary>
    Public Class Cylinder3d
        Inherits Projection3d

        Friend Sub New()
        End Sub
    End Class

    Public Class ControlPoint
    End Class

End Namespace
