' Stand-in for the CAD host's API: points, vectors and 4x4 placement matrices.

Namespace Ingr.SP3D.Common.Middle

    Public Class Position
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New(x As Double, y As Double, z As Double, isPersistent As Boolean)
            Me.New(x, y, z)
        End Sub
    End Class

    Public Class Vector
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Class

    ''' <summary>
    ''' 16 doubles, index = column * 4 + row: slots 0-2 hold the image of the X axis, 4-6 of Y,
    ''' 8-10 of Z, 12-14 the origin. A * B applies B first, then A.
    ''' </summary>
    Public Class Matrix4X4
        Private ReadOnly _values(15) As Double

        Public Sub New()
            _values(0) = 1
            _values(5) = 1
            _values(10) = 1
            _values(15) = 1
        End Sub

        Public Sub New(values As Double(), isOrthogonal As Boolean)
            Array.Copy(values, _values, 16)
        End Sub

        Public Sub SetIndexValue(index As Integer, value As Double)
            _values(index) = value
        End Sub

        Public ReadOnly Property Origin As Position
            Get
                Return New Position(_values(12), _values(13), _values(14))
            End Get
        End Property

        Public ReadOnly Property XAxis As Vector
            Get
                Return New Vector(_values(0), _values(1), _values(2))
            End Get
        End Property

        ''' <summary>Maps a point: the rotation part, then the origin.</summary>
        Public Function Apply(p As Position) As Position
            Return New Position(_values(0) * p.X + _values(4) * p.Y + _values(8) * p.Z + _values(12),
                                _values(1) * p.X + _values(5) * p.Y + _values(9) * p.Z + _values(13),
                                _values(2) * p.X + _values(6) * p.Y + _values(10) * p.Z + _values(14))
        End Function

        Public Shared Operator *(a As Matrix4X4, b As Matrix4X4) As Matrix4X4
            Dim product As New Matrix4X4()
            For column = 0 To 3
                For row = 0 To 3
                    Dim sum As Double = 0
                    For k = 0 To 3
                        sum += a._values(k * 4 + row) * b._values(column * 4 + k)
                    Next
                    product._values(column * 4 + row) = sum
                Next
            Next
            Return product
        End Operator

        ''' <summary>The late-bound form: the right operand is a Matrix4X4 typed as Object.</summary>
        Public Shared Operator *(a As Matrix4X4, b As Object) As Matrix4X4
            Return a * DirectCast(b, Matrix4X4)
        End Operator
    End Class

End Namespace
