Option Compare Text

Namespace VALSALOR.Tools
''' <summary>
''' Each converter returns its default instead of throwing, so a failed conversion cannot be told
''' apart from a real value equal to the default.
''' </summary>
Public Module JF_Convert

    ''' <summary>
    ''' Converts an Object to Date (no Matter what Type)
    ''' </summary>
    ''' <param name="Obj_in"></param>
    ''' <param name="DefaultValueOnEx"></param>
    ''' <return>Object as Date / </return>
    ''' <remarks></remarks>
    <Obsolete("Hallo Tim, ist ein Vorschlag das allgemeingültig zu halten: Use CTypeTry(Of DateTime)(ObjectToConvert) or CTypeTryDefault(Of DateTime)(ObjectToConvert, DefaultDateValue)", False)> _
    Public Function JF_CDate(ByVal Obj_in As Object, Optional ByVal DefaultValueOnEx As Date = JF_ToolsFile.JF_DateReset) As Date
        Try
            ' Values that IsNull reports as null skip conversion and return the default.
            If JF_NullValues_NZ.NullValues.IsNull(Obj_in) Then Return DefaultValueOnEx
            Return CDate(Obj_in)
        Catch ex As Exception
            Return DefaultValueOnEx
        End Try
    End Function

    ''' <summary>
    ''' Converts an Object to Integer (no Matter what Type)
    ''' </summary>
    ''' <param name="Obj_in"></param>
    ''' <param name="DefaultValueOnEx"></param>
    ''' <return>Object as Integer / </return>
    ''' <remarks></remarks>
    <Obsolete("Hallo Tim, ist ein Vorschlag das allgemeingültig zu halten: Use CTypeTry(Of Integer)(ObjectToConvert) or CTypeTryDefault(Of Integer)(ObjectToConvert, DefaultIntegerValue)", False)> _
    Public Function JF_CInt(ByVal Obj_in As Object, Optional ByVal DefaultValueOnEx As Integer = JF_ToolsFile.JF_IntegerReset) As Integer
        Try
            If JF_NullValues_NZ.NullValues.IsNull(Obj_in) Then Return DefaultValueOnEx
            ' CInt rounds fractions to the nearest even number, e.g. 2.5 gives 2, and parses text
            ' in the current culture.
            Return CInt(Obj_in)
        Catch ex As Exception
            Return DefaultValueOnEx
        End Try
    End Function

    ''' <summary>
    ''' Converts an Object to Long (no Matter what Type)
    ''' </summary>
    ''' <param name="Obj_in"></param>
    ''' <param name="DefaultValueOnEx"></param>
    ''' <return>Object as Long / </return>
    ''' <remarks></remarks>
    <Obsolete("Hallo Tim, ist ein Vorschlag das allgemeingültig zu halten: Use CTypeTry(Of Long)(ObjectToConvert) or CTypeTryDefault(Of Long)(ObjectToConvert, DefaultLongValue)", False)> _
    Public Function JF_CLng(ByVal Obj_in As Object, Optional ByVal DefaultValueOnEx As Long = JF_ToolsFile.JF_LongReset) As Long
        Try
            If JF_NullValues_NZ.NullValues.IsNull(Obj_in) Then Return DefaultValueOnEx
            Return CLng(Obj_in)
        Catch ex As Exception
            Return DefaultValueOnEx
        End Try
    End Function


    ''' <summary>
    ''' Converts an Object to Boolean (no Matter what Type)
    ''' </summary>
    ''' <param name="Obj_in"></param>
    ''' <param name="DefaultValueOnEx"></param>
    ''' <return>Object as Boolean / </return>
    ''' <remarks></remarks>
    <Obsolete("Hallo Tim, ist ein Vorschlag das allgemeingültig zu halten: Use CTypeTry(Of Boolean)(ObjectToConvert) or CTypeTryDefault(Of Boolean)(ObjectToConvert, DefaultBooleanValue)", False)> _
    Public Function JF_CBool(ByVal Obj_in As Object, Optional ByVal DefaultValueOnEx As Boolean = False) As Boolean
        Try
            If JF_NullValues_NZ.NullValues.IsNull(Obj_in) Then Return DefaultValueOnEx
            ' Empty text returns the default directly instead of going through a conversion
            ' exception.
            If Obj_in.ToString = "" Then Return DefaultValueOnEx
            Return CBool(Obj_in)
        Catch ex As Exception
            Return DefaultValueOnEx
        End Try
    End Function

    ''' <summary>
    ''' Converts an Object to String (no Matter what Type)
    ''' </summary>
    ''' <param name="Obj_in"></param>
    ''' <param name="DefaultValueOnEx"></param>
    ''' <return>Object as String / </return>
    ''' <remarks></remarks>
    <Obsolete("Hallo Tim, ist ein Vorschlag das allgemeingültig zu halten: Use CTypeTry(Of String)(ObjectToConvert) or CTypeTryDefault(Of String)(ObjectToConvert, DefaultStringValue)", False)> _
    Public Function JF_CStr(ByVal Obj_in As Object, Optional ByVal DefaultValueOnEx As String = "") As String
        Try
            If JF_NullValues_NZ.NullValues.IsNull(Obj_in) Then Return DefaultValueOnEx
            Return CStr(Obj_in)
        Catch ex As Exception
            Return DefaultValueOnEx
        End Try
    End Function

    Public Function JF_CParameterValueStr(ByVal ParameterValueIn As String) As String
        ' Only a space triggers quoting, which keeps the value as one command-line argument.
        ' Passing Nothing throws.
        If ParameterValueIn.Contains(" ") Then
            Return """" & ParameterValueIn & """"
        Else
            Return ParameterValueIn
        End If
    End Function


    ''' <summary>
    ''' Anstelle von VBVal
    ''' </summary>
    ''' <param name="StringConvertToDouble">DoubleValue as String</param>
    ''' <param name="NumberGroupSeparator"></param>
    ''' <param name="NumberDecimalSeparator"></param>
    ''' <param name="defaultValueIfConvertDidNotWorked"></param>
    ''' <returns>Double if works</returns>
    ''' <remarks>Parameters optional</remarks>
    Public Function JF_Val(ByVal StringConvertToDouble As String, _
                           Optional ByVal NumberGroupSeparator As Char = " "c, _
                           Optional ByVal NumberDecimalSeparator As Char = ","c, _
                           Optional ByVal defaultValueIfConvertDidNotWorked As Double = JF_ToolsFile.JF_DoubleReset) _
    As Double
        'ReturnValue
        Dim retDouble As Double

        ' The code below treats the returned text as the digits after the decimal separator and
        ' cuts the separator off by length. If it yields "5" for "1 234,5", the string becomes
        ' "1234.5".
        Dim gettedValue As String = JF_ToolsString.StringTrimOnWordL(StringConvertToDouble, NumberDecimalSeparator, "")
        If gettedValue = "" Then
            ' Without a fraction, decimal and group separators are removed.
            StringConvertToDouble = StringConvertToDouble.Replace(NumberDecimalSeparator, "").Replace(NumberGroupSeparator, "")
        Else
            StringConvertToDouble = StringConvertToDouble.Substring(0, StringConvertToDouble.Length - gettedValue.Length - 1).Replace(NumberGroupSeparator, "") & "." & gettedValue
        End If

        'Convert:
        Try
            ' The invariant culture makes "." the decimal point whatever the machine's culture.
            retDouble = System.Convert.ToDouble(StringConvertToDouble, System.Globalization.NumberFormatInfo.InvariantInfo)
        Catch ex As Exception
            retDouble = defaultValueIfConvertDidNotWorked
        End Try

        'Return Double
        Return retDouble
    End Function

End Module
End Namespace
