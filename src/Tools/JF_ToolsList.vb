Namespace VALSALOR.Tools
''' <summary>
''' The JF_ToolsList class contains a number of useful subs and functions
''' to work with Lists 
''' </summary>
Public Class JF_ToolsList

#Region "String Array"
    Public Shared Function ListOfStringAsString(ByVal StringList As List(Of String), ByVal SepString As String) As String
        Dim myStr As String = ""
        If StringList IsNot Nothing AndAlso StringList.Count > 0 Then
            For Each itm As String In StringList
                myStr = myStr & itm & SepString
            Next
            myStr = myStr.Substring(0, myStr.Length - SepString.Length)
        End If
        Return myStr
    End Function
#End Region

End Class


End Namespace
