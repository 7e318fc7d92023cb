' Stand-in for the CAD host's API: the base of every equipment-assembly symbol class, and the
' attribute that its assembly outputs carry.

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services

Namespace Ingr.SP3D.Equipment.Middle.Services

    ''' <summary>
    ''' The host fills the attributed fields, sets Occurrence to the equipment, then calls
    ''' ConstructOutputs and EvaluateAssembly (see StandIn.SymbolHost).
    ''' </summary>
    Public MustInherit Class EquipmentAssemblyDefinition

        ''' <summary>The outputs that the user has taken control of.</summary>
        Friend ReadOnly Property UserControlled As New HashSet(Of BusinessObject)

        Public Property Occurrence As BusinessObject
        Public ReadOnly Property OccurrenceConnection As New OccurrenceConnection

        Protected MustOverride Sub ConstructOutputs()

        Public MustOverride Sub EvaluateAssembly()

        ''' <summary>Lets the host call the protected ConstructOutputs.</summary>
        Friend Sub RunConstructOutputs()
            ConstructOutputs()
        End Sub

        Public Function CreateDatumShape(name As String, aspect As AspectID, axis As AxisDirection, position As Position, Optional isPersistent As Boolean = False) As GenericShape
            Return New GenericShape(name, position, DirectCast(Occurrence, Equipment))
        End Function

        Public Function IsBehaviorControlledByUser(bo As BusinessObject) As Boolean
            Return UserControlled.Contains(bo)
        End Function

        Public Sub SetChildPositonRelativeToParent(shape As GenericShape, position As Position)
            shape.Position = position
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Field)>
    Public Class CustomPropertyManagementAttribute
        Inherits Attribute

        Public Sub New(interfaceName As String, Optional status As CustomPropertyStatus = Nothing)
        End Sub
    End Class

End Namespace
