' Stand-in for the CAD host's API: a property value on a business object and the names that
' identify it.

Namespace Ingr.SP3D.Common.Middle

    Public Class PropertyValue
        Public ReadOnly Property PropertyInfo As PropertyInformation
        Friend Value As Object

        Friend Sub New(info As PropertyInformation)
            PropertyInfo = info
        End Sub
    End Class

    Public Class PropertyInformation
        Public ReadOnly Property Name As String
        Public ReadOnly Property InterfaceInfo As InterfaceInformation

        Friend Sub New(name As String, interfaceInfo As InterfaceInformation)
            Me.Name = name
            Me.InterfaceInfo = interfaceInfo
        End Sub
    End Class

    Public Class InterfaceInformation
        Public ReadOnly Property Name As String

        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

End Namespace
