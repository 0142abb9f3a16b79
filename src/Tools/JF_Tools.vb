Namespace VALSALOR.Tools
    Public Module JF_Tools

        ''' Wandelt value nach den CType-Regeln von Visual Basic in t; False, wenn das nicht geht
        Public Function CTypeTry(Of t)(value As Object, ByRef result As t) As Boolean
            Try
                ' Conversions.ChangeType applies Visual Basic conversion rules, so a string such
                ' as "12" becomes 12 for Integer. Any exception is caught and reported as False,
                ' which leaves result as the caller passed it.
                result = CType(CompilerServices.Conversions.ChangeType(value, GetType(t)), t)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' Der gewandelte Wert, sonst default_p
        Public Function CTypeTryDefault(Of t)(value As Object, default_p As t) As t
            ' result starts as the default of t but is only returned after a successful
            ' conversion.
            Dim result As t
            If CTypeTry(Of t)(value, result) Then Return result
            Return default_p
        End Function

        Public Function BooleanTrueFalseToggle(value As Boolean) As Boolean
            Return Not value
        End Function

        ''' Binär serialisiert; Nothing bleibt Nothing
        Public Function ObjectToBytes(Of t)(value As t) As Byte()
            ' A Nothing value gives a Nothing array, and ObjectFromBytes turns a Nothing array
            ' back into Nothing.
            If value Is Nothing Then Return Nothing
            Using ms As New IO.MemoryStream
                Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bf.Serialize(ms, value)
                Return ms.ToArray
            End Using
        End Function

        Public Function ObjectFromBytes(Of t)(bytes As Byte()) As t
            If bytes Is Nothing Then Return Nothing
            Using ms As New IO.MemoryStream(bytes)
                Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' The deserialized object is cast to t, so bytes holding another type raise an
                ' InvalidCastException.
                Return CType(bf.Deserialize(ms), t)
            End Using
        End Function

    End Module
End Namespace
