' Persistencer subclass that never touches storage: LoadValue yields Nothing for every name,
' SaveValue discards its bytes, and only the persistence URI is kept.
Namespace VALSALOR.Tools.Persistencer

    ''' Persistencer, der nichts lädt und nichts speichert (nur Defaults)
    Public Class DefaultsOnlyPersistencer(Of t)
        Inherits Persistencer(Of t)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Every value name gets Nothing, so no stored value is ever read back.
        ''' </summary>
        Public Overrides Function LoadValue(valueName As String) As Byte()
            Return Nothing
        End Function

        Public Overrides Property PersistenceURI As Uri
            Get
                Return _persistenceURI
            End Get
            Set(value As Uri)
                _persistenceURI = value
            End Set
        End Property

        ''' <summary>
        ''' Empty on purpose, so saving leaves no trace.
        ''' </summary>
        Public Overrides Sub SaveValue(valueName As String, value As Byte())
        End Sub

    End Class

End Namespace
