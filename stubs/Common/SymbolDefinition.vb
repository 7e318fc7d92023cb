' Stand-in for the CAD host's API: the inputs, aspects and attributes that a symbol class declares.

Namespace Ingr.SP3D.Common.Middle

    Public Class InputDouble
        Public Property Value As Double
    End Class

    Public Class InputCatalogPart
    End Class

    Public Class AspectDefinition
        Public ReadOnly Property Outputs As New OutputDictionary
    End Class

    Public Class AspectOutputDefinition
    End Class

    ''' <summary>The physical outputs of one aspect, by key.</summary>
    Public Class OutputDictionary
        Inherits Dictionary(Of String, Object)
    End Class

    <AttributeUsage(AttributeTargets.Field)>
    Public Class InputDoubleAttribute
        Inherits Attribute

        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property DefaultValue As Double

        Public Sub New(index As Integer, name As String, description As String, defaultValue As Double)
            Me.Index = index
            Me.Name = name
            Me.DefaultValue = defaultValue
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Field)>
    Public Class InputCatalogPartAttribute
        Inherits Attribute

        Public Sub New(index As Integer)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Field)>
    Public Class AspectAttribute
        Inherits Attribute

        Public Sub New(name As String, description As String, aspect As AspectID)
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class VariableOutputsAttribute
        Inherits Attribute
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class CacheOptionAttribute
        Inherits Attribute

        Public Sub New(cacheOption As CacheOptionType)
        End Sub
    End Class

End Namespace

Namespace Ingr.SP3D.Common.Middle.Services

    ''' <summary>
    ''' An output that EvaluateAssembly makes (the datum, a port). The user can delete it
    ''' (HasBeenDeletedByUser), after which it is not made again.
    ''' </summary>
    Public Class AssemblyOutput
        Public Property Output As BusinessObject
        Public Property CanDeleteIndependently As Boolean
        Public Property HasBeenDeletedByUser As Boolean
    End Class

    <AttributeUsage(AttributeTargets.Field)>
    Public Class AssemblyOutputAttribute
        Inherits Attribute

        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Name As String

        Public Sub New(index As Integer, name As String)
            Me.Index = index
            Me.Name = name
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class SymbolVersionAttribute
        Inherits Attribute

        Public Sub New(version As String)
        End Sub
    End Class

    Public Interface ICustomWeightCG
        Sub EvaluateWeightCG(businessObject As BusinessObject)
    End Interface

End Namespace
