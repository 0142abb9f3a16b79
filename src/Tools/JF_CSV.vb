Namespace VALSALOR.Tools
Public Class JF_CSV

    ''' <summary>
    ''' Export vorb. Semikronen ersetzen
    ''' </summary>
    ''' <param name="NameIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Semik_Out(ByVal NameIn As String) As String
        ' Hides ";" behind a token so a value cannot split a CSV field. Semik_Revers restores it,
        ' and also turns any literal occurrence of the token back into ";".
        Return NameIn.Replace(";", "#Chr(59)#")
    End Function

    ''' <summary>
    ''' Imput Semikronen wieder ersetzen
    ''' </summary>
    ''' <param name="NameIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function Semik_Revers(ByVal NameIn As String) As String
        Return NameIn.Replace("#Chr(59)#", ";")
    End Function

End Class
End Namespace
