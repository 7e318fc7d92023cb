' Stand-in for the CAD host's API: the ports that a symbol class places on its equipment.

Imports Ingr.SP3D.Common.Middle

Namespace Ingr.SP3D.Equipment.Middle

    Public Class GenericPort
        Inherits BusinessObject

        ''' <summary>Where the port lies, in world coordinates.</summary>
        Public Property Location As Position
        Public Property NormalVector As Vector
        Public ReadOnly Property PortConstraint As New PortConstraint
    End Class

    Public Class DistributionPort
        Inherits GenericPort
    End Class

    Public Class CablePort
        Inherits DistributionPort

        Public ReadOnly Property PartNumber As String
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Equipment As ISystem

        Public Sub New(partNumber As String, portIndex As Integer, parent As ISystem, Optional isPersistent As Boolean = False)
            Me.PartNumber = partNumber
            Index = portIndex
            Equipment = parent
        End Sub
    End Class

    Public Class PortConstraint
        Public Property PortPlacementType As PortPlacementType
        Public Property ReferenceGeometry As BusinessObject
    End Class

End Namespace
