' Stand-in for the CAD host's API: the base of every object the host keeps. It keeps the
' property values set on it, each under its interface and property name.

Namespace Ingr.SP3D.Common.Middle

    Public Class BusinessObject
        Private ReadOnly _properties As New List(Of PropertyValue)

        ''' <summary>The properties set on this object, in the order they were first set.</summary>
        Public Function GetAllProperties() As ReadOnlyCollection(Of PropertyValue)
            Return _properties.AsReadOnly()
        End Function

        ''' <summary>Sets a property's value; the first set adds the property.</summary>
        Public Sub SetPropertyValue(value As Object, interfaceName As String, propertyName As String)
            Dim prop = _properties.Find(Function(p) p.PropertyInfo.Name = propertyName AndAlso
                                                    p.PropertyInfo.InterfaceInfo.Name = interfaceName)
            If prop Is Nothing Then
                prop = New PropertyValue(New PropertyInformation(propertyName, New InterfaceInformation(interfaceName)))
                _properties.Add(prop)
            End If
            prop.Value = value
        End Sub
    End Class

End Namespace
