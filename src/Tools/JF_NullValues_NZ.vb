Option Compare Text

Namespace VALSALOR.Tools
    Public Module JF_NullValues_NZ

        Public Class NullValues

            ''' Liefert Object_r_p, wenn Object_p Nothing oder DBNull ist, sonst Object_p
            Public Shared Function Nz(Object_p As Object, Object_r_p As Object) As Object
                ' Nothing and DBNull.Value both count as null here.
                If IsNull(Object_p) Then
                    Return Object_r_p
                End If
                ' The non-generic overload returns the value unchanged, without conversion.
                Return Object_p
            End Function

            ''' Liefert Object_r_p, wenn Object_p Nothing oder DBNull ist, sonst Object_p als t
            Public Shared Function Nz(Of t)(Object_p As Object, Object_r_p As t) As t
                If IsNull(Object_p) Then
                    Return Object_r_p
                End If
                ' Non-null values go through JF_Tools.CTypeTryDefault with the fallback passed
                ' along.
                Return JF_Tools.CTypeTryDefault(Of t)(Object_p, Object_r_p)
            End Function

            ''' Prüft auf Nothing oder DBNull
            Public Shared Function IsNull(Object_p As Object) As Boolean
                If Object_p Is Nothing Then
                    Return True
                End If
                ' Checked after Nothing, because calling Equals on Nothing would throw.
                If Object_p.Equals(DBNull.Value) Then
                    Return True
                End If
                Return False
            End Function

        End Class

    End Module
End Namespace
