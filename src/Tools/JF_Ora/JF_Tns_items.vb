Option Compare Text

Namespace VALSALOR.Tools.JF_Ora
''' <summary>
''' TnsItemCls holds one Tsn item read from a tnsnames.ora file.
''' <example>
''' -------------
''' mydb =
''' (DESCRIPTION =
''' (ADDRESS_LIST=
''' (ADDRESS = (PROTOCOL = TCP)(HOST = dbserver.example)(PORT = 1521))
''' )
''' (CONNECT_DATA =(SERVICE_NAME = mydb))
''' )
''' ------------------------------
''' 
''' The above text is parsed into a Tns item that look like follow:
''' ------------------------------
'''TnsName="mydb"
'''Connection="(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=dbserver.example)(PORT=1521)))(CONNECT_DATA=(SERVICE_NAME=mydb)))"
''' </example>
''' </summary>
''' <remarks></remarks>
Public Class TnsItem_cls
    Sub New()
        RestetToDefaultValue()
    End Sub
    Public Sub RestetToDefaultValue()
        TnsName = ""
        TnsConnection = ""
        TnsItemParseOK = False
    End Sub


#Region "TnsName_prop ======================================================"
    Private TnsName_lp As String

    Property TnsName() As String
        Get
            Return TnsName_lp
        End Get
        Set(ByVal value As String)
            TnsName_lp = value
        End Set
    End Property
#End Region 'TnsName_prop -----------------------------------------------

#Region "TnsConnection_prop ======================================================"
    Private TnsConnection_lp As String

    Property TnsConnection() As String
        Get
            Return TnsConnection_lp
        End Get
        Set(ByVal value As String)
            TnsConnection_lp = value
        End Set
    End Property
#End Region 'TnsConnection_prop -----------------------------------------------

#Region "TnsItemParseOK_prop ======================================================"
    Private TnsItemParseOK_lp As Boolean

    Property TnsItemParseOK() As Boolean
        Get
            Return TnsItemParseOK_lp
        End Get
        Set(ByVal value As Boolean)
            TnsItemParseOK_lp = value
        End Set
    End Property
#End Region 'TnsItemParseOK_prop -----------------------------------------------
    Public Overrides Function ToString() As String
        Return "TnsName:[" & TnsName & "] ParseOk:[" & TnsItemParseOK.ToString & "] Connection:[" & TnsConnection & "]"
    End Function
End Class
''' <summary>
''' Handel  Oracle tnsnames.ora files. It can parse the text into Tnsitmes
''' </summary>
''' <remarks></remarks>
Public Class TnsNamesOra_cls
    Sub New(ByVal tnsNames_Ora_DPNE_p As String)
        tnsNames_Ora_DPNE = tnsNames_Ora_DPNE_p
    End Sub
#Region "TnsItems_prop ======================================================"
    Private TnsItems_lp As New List(Of TnsItem_cls)

    ''' <summary>
    ''' This Property contains all the tns ora items in a list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property TnsItems() As List(Of TnsItem_cls)
        Get
            Return TnsItems_lp
        End Get
        Set(ByVal value As List(Of TnsItem_cls))
            TnsItems_lp = value
        End Set
    End Property
#End Region 'TnsItems_prop -----------------------------------------------
    ''' <summary>
    ''' One Tnd item is searched for by the name of the Tnd item
    ''' </summary>
    ''' <param name="TnsItem_NameSearchFor_p">The name of the Tns Item</param>
    ''' <returns>a Tns item with TnsItemParseOK = true if found else a Tns Item with TnsItemParseOK = false and TnsName is filled in, but TnsConnection is not filled in</returns>
    ''' <remarks></remarks>
    Public Function TnsItem(ByVal TnsItem_NameSearchFor_p As String) As TnsItem_cls
        Dim CurTnsItem As New TnsItem_cls
        For Each TnsItemCur In TnsItems
            If TnsItemCur.TnsName = TnsItem_NameSearchFor_p Then
                CurTnsItem = TnsItemCur
                Exit For
            End If
        Next
        If Not CurTnsItem.TnsItemParseOK Then CurTnsItem.TnsName = TnsItem_NameSearchFor_p
        Return CurTnsItem
    End Function

    ''' <summary>
    ''' This function search for a Tns Item and then copy the found item to TnsItem_Obj_p
    ''' </summary>
    ''' <param name="TnsItem_Name_p">The name of the Tns Item to search for</param>
    ''' <param name="TnsItem_Obj_p">Where the found item is copied to</param>
    ''' <returns>True if item is found else false</returns>
    ''' <remarks></remarks>
    Public Function TnsItemCopy(ByVal TnsItem_Name_p As String, ByRef TnsItem_Obj_p As TnsItem_cls) As Boolean
        Dim TnsItemCur_u = TnsItem(TnsItem_Name_p)
        With TnsItem_Obj_p
            .RestetToDefaultValue()
            .TnsName = TnsItemCur_u.TnsName
            .TnsConnection = TnsItemCur_u.TnsConnection
            .TnsItemParseOK = TnsItemCur_u.TnsItemParseOK
        End With
        Return TnsItemCur_u.TnsItemParseOK
    End Function


#Region "find and open the tns file from ora directory and parse to tnsnames_ora_string() to tns items"
#Region "tnsNames_Ora_DPNE_prop ======================================================"
    Public Property tnsNames_Ora_DPNE() As String
        Get
            Return tnsNames_Ora_JF_FileProcessing_Obj.FileDef.File_DPNE
        End Get
        Set(ByVal value As String)
            tnsNames_Ora_JF_FileProcessing_Obj.FileDef.File_DPNE = value
            TnsItemsParse()
        End Set
    End Property
#End Region 'tnsNames_Ora_DPNE_prop -----------------------------------------------

#End Region
    '==========================================================================
    Dim tnsNames_Ora_JF_FileProcessing_Obj As New JF_ToolsFile.JF_FileProcessing_cls("")
    Public Sub TnsItemsParse()
        Dim br_c As Integer = 0
        Dim bl_c As Integer = 0
        Dim SearchNameLine As Boolean = True
        Dim SearchTnsDataLine As Boolean = False
        Dim CountTnsItem As Integer = -1
        TnsItems.Clear()
        tnsNames_Ora_JF_FileProcessing_Obj.FileReadAllText()
        With tnsNames_Ora_JF_FileProcessing_Obj
            For Each TnsLine In .ListOfString_LinesWithOutEmpty_TextLines
                If Not TnsLine.Trim.StartsWith(CommentChar) Then
                    If SearchNameLine Then
                        If TnsLine.Trim.EndsWith("=") Then
                            CountTnsItem += 1
                            TnsItems.Add(New TnsItem_cls)
                            TnsItems(CountTnsItem).TnsName = TnsLine.Trim(New Char() {" "c, "="c})
                            TnsItems(CountTnsItem).TnsConnection = ""
                            SearchNameLine = False
                            SearchTnsDataLine = True
                        End If
                    ElseIf SearchTnsDataLine Then
                        For i_c = 0 To TnsLine.Length - 1
                            If TnsLine(i_c) = "("c Then
                                br_c += 1
                            End If
                            If TnsLine(i_c) = ")"c Then
                                bl_c += 1
                            End If
                        Next
                        TnsItems(CountTnsItem).TnsConnection &= TnsLine.Trim.Replace(" ", "")
                        If br_c = bl_c Then
                            TnsItems(CountTnsItem).TnsItemParseOK = True
                            br_c = 0
                            bl_c = 0
                            SearchNameLine = True
                            SearchTnsDataLine = False
                        End If
                    End If
                End If
            Next
        End With
    End Sub
    Private Const CommentChar As String = "#"
    Public Sub test()
        Dim itm1 As New TnsItem_cls
        If TnsItemCopy("tc8wx", itm1) Then
        End If
        For Each itm In TnsItems
        Next
    End Sub

End Class

End Namespace
