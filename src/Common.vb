''' <summary>
''' Converts meters to inches through the unit-of-measure manager and sets a double property on a
''' business object by attribute name alone. Setting first scans the object's properties to find
''' which interface owns that attribute, because SetPropertyValue needs the interface name as well.
''' </summary>
Module Common

    Public Function ConvertMToInch(dblValInMeter As Double) As Double
        Try
            Return Ingr.SP3D.Common.Middle.Services.MiddleServiceProvider.UOMMgr.ConvertUnitToUnit(Ingr.SP3D.Common.Middle.Services.UnitType.Distance, dblValInMeter, Ingr.SP3D.Common.Middle.Services.UnitName.DISTANCE_METER, Ingr.SP3D.Common.Middle.Services.UnitName.DISTANCE_INCH)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' The attribute must exist on the object, since a failed lookup returns Nothing and its
    ''' PropertyInfo is then read.
    ''' </summary>
    Public Sub SetBOPropertyValue(oBO As Ingr.SP3D.Common.Middle.BusinessObject, strAttributeName As String, dblValue As Double)
        Dim oPropertyValue As Ingr.SP3D.Common.Middle.PropertyValue
        oPropertyValue = GetAttributeValue(oBO, strAttributeName)
        oBO.SetPropertyValue(dblValue, oPropertyValue.PropertyInfo.InterfaceInfo.Name, strAttributeName)
    End Sub
    Public Function GetAttributeValue(oBO As Ingr.SP3D.Common.Middle.BusinessObject, strAttributeName As String) As Ingr.SP3D.Common.Middle.PropertyValue
        Try
            Dim oPropertyValue As Ingr.SP3D.Common.Middle.PropertyValue
            Dim colPropVal As Collections.ObjectModel.ReadOnlyCollection(Of Ingr.SP3D.Common.Middle.PropertyValue) = oBO.GetAllProperties()
            ' The first name match wins, so a same-named attribute on a later interface is never
            ' reached.
            For Each oPropertyValue In colPropVal
                If oPropertyValue.PropertyInfo.Name = strAttributeName Then
                    Return oPropertyValue
                End If
            Next
            ' No match gives Nothing instead of an exception.
            Return (CType(Nothing, Ingr.SP3D.Common.Middle.PropertyValue))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Module
