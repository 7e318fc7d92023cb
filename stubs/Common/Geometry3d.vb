' Stand-in for the CAD host's API: the base of every shape. A shape keeps the points that bound
' it; Transform moves them.

Namespace Ingr.SP3D.Common.Middle

    Public MustInherit Class Geometry3d
        Inherits BusinessObject

        Public ReadOnly Property Points As New List(Of Position)

        Public Sub Transform(matrix As Matrix4X4)
            For i = 0 To Points.Count - 1
                Points(i) = matrix.Apply(Points(i))
            Next
        End Sub
    End Class

End Namespace
