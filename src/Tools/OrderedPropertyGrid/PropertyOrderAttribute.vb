Namespace VALSALOR.Tools.OrderedPropertyGrid
''' <summary>
''' Attribute that can be applied to properties in order to support fixed PropertyGrid ordering.
''' </summary>
''' <remarks>Mark your properties with the PropertyOrderAttribute to define
''' the order. Properties without the attribute get the order index 0.</remarks>
<AttributeUsage(AttributeTargets.Property)>
Public Class PropertyOrderAttribute
    Inherits Attribute

    Private _order As Integer

    ''' <summary>
    ''' Sets the order value.
    ''' </summary>
    ''' <param name="order">Order index of Property.</param>
    Public Sub New(order As Integer)
        ' Any Integer is accepted, including negatives and duplicates. Unmarked properties share
        ' 0, and ties are left to the sorter.
        Me._order = order
    End Sub

    ''' <summary>
    ''' Gets the order index of the Property.
    ''' </summary>
    Public ReadOnly Property Order() As Integer
        Get
            Return Me._order
        End Get
    End Property

End Class
End Namespace
