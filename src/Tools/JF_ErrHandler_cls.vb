Namespace VALSALOR.Tools
    Public Class JF_ErrHandler_cls

        Public Enum Appl_ErrMsg_Enum
            err0001_NotSpec = 1
            err0101_FileNotFound = 101
        End Enum

        ''' Fehlertext: Name des Enums und die Meldung
        Public Shared Function MyAppl_ErrToStr(errEnum As Appl_ErrMsg_Enum, errMsg As String) As String
            Return "Err:[" & errEnum.ToString & "] " & errMsg
        End Function

        ''' Fehlertext mit der Meldung der Exception (ex darf Nothing sein)
        Public Shared Function MyAppl_ExToStr(errEnum As Appl_ErrMsg_Enum, ex As Exception, exMsg As String) As String
            Dim exText As String = ""
            If ex IsNot Nothing Then exText = " Ex:[" & ex.Message & "]"
            Return MyAppl_ErrToStr(errEnum, exMsg) & exText
        End Function

    End Class
End Namespace
