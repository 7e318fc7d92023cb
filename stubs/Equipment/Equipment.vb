' Stand-in for the CAD host's API: the equipment that a symbol class is placed as, its catalog
' part and the datum shapes placed on it.

Imports Ingr.SP3D.Common.Middle

Namespace Ingr.SP3D.Common.Middle

    ''' <summary>A parent that ports hang on; the equipment is one.</summary>
    Public Interface ISystem
    End Interface

End Namespace

Namespace Ingr.SP3D.Equipment.Middle

    Public Class Equipment
        Inherits BusinessObject
        Implements ISystem

        Public Property Part As Part

        ''' <summary>The placement: maps the symbol's local coordinates into the world.</summary>
        Public Property Matrix As Matrix4X4
    End Class

    Public Class Part
        Public Property PartNumber As String
    End Class

    ''' <summary>
    ''' A datum shape. Its position is relative to the equipment it sits on, so its world
    ''' location is Equipment.Matrix.Apply(Position).
    ''' </summary>
    Public Class GenericShape
        Inherits BusinessObject

        Public ReadOnly Property Name As String
        Public Property Position As Position
        Public ReadOnly Property Equipment As Equipment

        Friend Sub New(name As String, position As Position, equipment As Equipment)
            Me.Name = name
            Me.Position = position
            Me.Equipment = equipment
        End Sub
    End Class

End Namespace
