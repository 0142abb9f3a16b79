Option Compare Text

Imports System.ComponentModel
Imports System.Reflection

Namespace VALSALOR.Tools
Public MustInherit Class PropertyChangedNotifyingBase
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Allows to also call OnPropertyChanged() for a given list of other
    ''' properties. This is helpful, when a certain property changes not
    ''' only this very property has its value changed, but also one of more
    ''' other properties are affected.
    ''' 
    ''' Example:
    ''' Property PosX has a resetAlso attribute for property ActualPosX.
    ''' ActualPosX = Math.Max( PosX - MinX, 0 )
    ''' 
    ''' So the property PosX has to define the attribute:
    ''' ResetAlso("ActualPosX")
    ''' Property PosX As Integer
    ''' Get
    '''     Return _myPosX 
    ''' End Get
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public Class ResetAlsoAttribute : Inherits Attribute

        Private ReadOnly _otherPropertyName As String
        Public ReadOnly Property PropertyName As String
            Get
                Return _otherPropertyName
            End Get
        End Property

        Public Sub New(otherPropertyName As String)
            Me._otherPropertyName = otherPropertyName
        End Sub
    End Class


#Region "ImplementInotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Notify property change to framework. When changed, depending 
    ''' properties are reset (see "ResetAlsoAttribute").</summary>
    ''' <param name="propertyName"></param>
    ''' <remarks>Use method in property set method.</remarks>
    Public Sub OnPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        ' Dependents are notified before this property's own event, and each of them again follows
        ' its own attributes, so chains are notified depth first. Declared dependencies must not
        ' form a cycle, or this recursion never ends.
        ResetDependentProperties(propertyName)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Resets all dependent properties which are marked "CorrectiveProperty..."
    ''' <see cref="ResetAlsoAttribute">See also attribute which also resets 
    ''' this property.</see></summary>
    ''' 
    Private Sub ResetDependentProperties(propertyName As String)

        Dim type As Type = Me.[GetType]()
        ' The lookup uses the runtime type, so properties of derived classes are found. An empty
        ' or unknown name leaves propInfo as Nothing, and then no dependent is notified.
        Dim propInfo As PropertyInfo = type.GetProperty(propertyName)
        If propInfo Is Nothing Then Return

        For Each correctiveProp As String In ResetAlsoFor(propInfo)
            OnPropertyChanged(correctiveProp)
        Next
    End Sub

#End Region ' Implement INotifyPropertyChanged

#Region "ResetsOtherProperties"

    ''' <summary>
    ''' Properties dependent on the given property, taken from its
    ''' ResetAlso attributes.</summary>
    ''' <param name="propInfo">PropertyInfo denoting change of a property 
    ''' value.</param>
    ''' <returns>Enumeration of property names named by the "reset"-attribs
    ''' of the given property.</returns>
    Protected Iterator Function ResetAlsoFor(propInfo As PropertyInfo) As IEnumerable(Of String)

        ' Attributes are read only from this declaration (inherit False). Since AllowMultiple is
        ' False, each property names at most one dependent.
        For Each resetAttrib As ResetAlsoAttribute _
            In propInfo.GetCustomAttributes(GetType(ResetAlsoAttribute), False)
            Yield resetAttrib.PropertyName
        Next
    End Function

#End Region

End Class
End Namespace
