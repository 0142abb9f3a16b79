Imports System.Text

Namespace VALSALOR.Tools

Public Class JF_StringBuilder
    ''' <summary>
    ''' letzten Chars aus StringBuilder rausnehmen
    ''' </summary>
    ''' <param name="SB_pr"></param>
    ''' <remarks>2.018 19.04.2012</remarks>
    Public Shared Sub TrimEndBlankCrLf(ByRef SB_pr As StringBuilder)
        TrimEndChar(SB_pr, {" "c, ControlChars.Cr, ControlChars.Lf})
    End Sub
    ''' <summary>
    ''' letzten Chars aus StringBuilder rausnehmen
    ''' </summary>
    ''' <param name="SB_pr"></param>
    ''' <param name="Char_p">ein 1-Char rausnehmen</param>
    ''' <remarks>2.018 19.04.2012</remarks>
    Public Shared Sub TrimEndChar(ByRef SB_pr As StringBuilder, ByVal Char_p As Char)
        TrimEndChar(SB_pr, {Char_p})
    End Sub
    ''' <summary>
    ''' letzten Chars aus StringBuilder rausnehmen
    ''' </summary>
    ''' <param name="SB_pr"></param>
    ''' <param name="Chars_p">mögliche Chars (irgendwelche) die rausgenommen werden können als Ablageliste</param>
    ''' <remarks>2.018 19.04.2012</remarks>
    Public Shared Sub TrimEndChar(ByRef SB_pr As StringBuilder, ByVal Chars_p() As Char)
        ' Removes chars from the end while the last one is in the set, and stops at the first
        ' other char or when empty. Example: "ab  " & vbCrLf becomes "ab". SB_pr must not be
        ' Nothing.
        Do While SB_pr.Length > 0 AndAlso
             TrimEndChar_IsInChar(SB_pr.Chars(SB_pr.Length - 1), Chars_p)
            SB_pr.Remove(SB_pr.Length - 1, 1)
        Loop
    End Sub

    Private Shared Function TrimEndChar_IsInChar(ByVal Char_p As Char, ByVal Chars_p() As Char) As Boolean
        ' An empty array matches nothing, so nothing is removed.
        For Each akt_ch As Char In Chars_p
            If Char_p = akt_ch Then
                Return True
            End If
        Next
        Return False
    End Function

End Class

End Namespace
