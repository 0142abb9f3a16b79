Imports System.ComponentModel
Imports System.Collections
Namespace VALSALOR.Tools.OrderedPropertyGrid
''' <summary>
''' Support sorting of properties even for derived classes.
''' </summary>
''' <remarks> 
''' The usage of the PropertySorter is done by marking each
''' class with a TypeConverter attribute.
''' </remarks>
Public Class PropertySorter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' Try to get the PropertyDescriptors.
    ''' </summary>
    Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes As Attribute()) As System.ComponentModel.PropertyDescriptorCollection

        Dim pdc As PropertyDescriptorCollection = Nothing
        Dim attr As Attribute = Nothing

        'Get the properties and their PropertyOrderAttribute
        pdc = TypeDescriptor.GetProperties(value, attributes)
        Dim orderedProperties As New ArrayList()

        ' Properties without the attribute count as order 0, so they sort among entries explicitly
        ' marked 0.
        For Each pd As PropertyDescriptor In pdc
            attr = pd.Attributes(GetType(PropertyOrderAttribute))

            If attr IsNot Nothing Then
                'Found a PropertyOrder attribute. 
                Dim poa As PropertyOrderAttribute = DirectCast(attr, PropertyOrderAttribute)
                orderedProperties.Add(New PropertyOrderPair(pd.Name, poa.Order))
            Else
                'No attribute, so default to 0
                orderedProperties.Add(New PropertyOrderPair(pd.Name, 0))
            End If
        Next

        'Sort using our custom PropertyOrderPair class.
        orderedProperties.Sort()
        ' The order comes from PropertyOrderPair's comparison. ArrayList.Sort is not stable, so
        ' equal indexes have no guaranteed order unless that comparison breaks ties.
        Dim propertyNames As New ArrayList()
        For Each pop As PropertyOrderPair In orderedProperties
            propertyNames.Add(pop.Name)
        Next

        'Pass in the ordered list to the Sort method of the PropertyDescriptorCollection
        Return pdc.Sort(DirectCast(propertyNames.ToArray(GetType(String)), String()))
    End Function

    ''' <summary>
    ''' Returns whether this converter can convert the object to the specified type, using the specified context.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GetPropertiesSupported(context As ITypeDescriptorContext) As Boolean
        ' Returning True makes the grid call GetProperties, so the object is shown expandable in
        ' this order.
        Return True
    End Function

End Class
End Namespace
