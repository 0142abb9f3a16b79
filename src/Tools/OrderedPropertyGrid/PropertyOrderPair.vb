Namespace VALSALOR.Tools.OrderedPropertyGrid
''' <summary>
''' Name and order index of a property, sorted by order, ties by name.
''' </summary>
Public Class PropertyOrderPair
    Implements IComparable

    Public ReadOnly Property Name As String
    Public ReadOnly Property Order As Integer

    Public Sub New(name As String, order As Integer)
        Me.Name = name
        Me.Order = order
    End Sub

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim other As PropertyOrderPair = DirectCast(obj, PropertyOrderPair)
        If Order <> other.Order Then Return Order.CompareTo(other.Order)
        Return String.Compare(Name, other.Name, StringComparison.Ordinal)
    End Function

End Class
End Namespace
