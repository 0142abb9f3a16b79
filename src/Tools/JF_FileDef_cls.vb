Option Compare Text

Option Strict On
Option Explicit On

#Region "Imports"

Imports System.IO

Imports System.Security.Permissions
Imports NLog

#End Region

Namespace VALSALOR.Tools
''' <summary>
''' Describes one file by its full path. FileInfo_Obj is set only if the file existed when File_DPNE
''' was last assigned, and the file-based properties read through it.
''' </summary>
Public Class JF_FileDef_cls

    Property DateLastAcces_datetime As DateTime

    Property DateCreated_datetime As DateTime

    Property FileInfo_Obj As FileInfo

    Property Ex As Exception


    Private SizeInByte_lp As Long



    ''' <summary>
    ''' Combines a set of folders/path-parts to a folder-path (f.e. provided to be part of a filename).
    ''' </summary>
    ''' <param name="basePath">The path to the base-directory.</param>
    ''' <returns>The full-path (Folderpath, NOT filename including file-extension)</returns>
    ''' <remarks></remarks>
    Public Shared Function CombinePath(ByVal basePath As String, Optional ByVal pathPart1 As String = Nothing, Optional ByVal pathPart2 As String = Nothing, Optional ByVal pathPart3 As String = Nothing, Optional ByVal pathPart4 As String = Nothing, Optional ByVal pathPart5 As String = Nothing, Optional createDirectoryIfMissing As Boolean = False) As String
        Dim retVal = basePath
        Dim pathParts = {pathPart1, pathPart2, pathPart3, pathPart4, pathPart5}
        If String.IsNullOrEmpty(basePath) Then
            Throw New System.ArgumentException("Cannot create a JF_FileDef_cls instance. The basePath must be provided.", NameOf(basePath))
        End If

        ' Nothing or empty parts are skipped, so gaps are allowed: CombinePath("C:\a", Nothing,
        ' "b") gives "C:\a\b". Path.Combine drops everything before a rooted part.
        For Each pathPart In pathParts
            If Not String.IsNullOrEmpty(pathPart) Then
                retVal = Path.Combine(retVal, pathPart)
            End If
        Next

        ' CreateDirectory also creates any missing parent folders.
        If createDirectoryIfMissing AndAlso Not Directory.Exists(retVal) Then
            Directory.CreateDirectory(retVal)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Creates a new instance from the parts provided as a path.
    ''' </summary>
    ''' <param name="basePath">The path to the base-directory (parent-director of the directories where the partths bolong to).</param>
    ''' <param name="pathPart1">Folder-names/parts to be added to the parent-folder which also is a part of the resulting filename.</param>
    ''' <param name="pathPart2">Folder-names/parts to be added to the parent-folder which also is a part of the resulting filename.</param>
    ''' <param name="pathPart3">Folder-names/parts to be added to the parent-folder which also is a part of the resulting filename.</param>
    ''' <param name="pathPart4">Folder-names/parts to be added to the parent-folder which also is a part of the resulting filename.</param>
    ''' <param name="pathPart5">Folder-names/parts to be added to the parent-folder which also is a part of the resulting filename.</param>
    ''' <param name="fileNE">The name and extension of the file to be combined with the path.</param>
    ''' <param name="createDirectoryIfMissing">Indicates whether a missing directory should be created (if even only temporarily).</param>
    ''' <returns>A new instance of JF_FileDef_cls</returns>
    Public Shared Function FromCombinedPath(
        basePath As String,
        Optional pathPart1 As String = Nothing, Optional pathPart2 As String = Nothing, Optional pathPart3 As String = Nothing, Optional pathPart4 As String = Nothing, Optional pathPart5 As String = Nothing,
        Optional fileNE As String = Nothing,
        Optional ByVal createDirectoryIfMissing As Boolean = False) As JF_FileDef_cls

        ' Folders are created before fileNE is checked, so a call without a file name can still
        ' leave new folders behind.
        Dim combinedPath = CombinePath(basePath, pathPart1, pathPart2, pathPart3, pathPart4, pathPart5, createDirectoryIfMissing)
        If String.IsNullOrEmpty(fileNE) Then
            Throw New System.ArgumentException("Cannot create a JF_FileDef_cls instance. The filename must be provided.", NameOf(fileNE))
        End If
        Dim fileDPNE = System.IO.Path.Combine(combinedPath, fileNE)
        Return New JF_FileDef_cls(fileDPNE)
    End Function


    ''' <summary>
    ''' While FileInfo_Obj is set, every read takes Length from it and overwrites any stored value.
    ''' If Length fails (for example, the file was removed), the size is 0. Without FileInfo_Obj,
    ''' the last value set is returned.
    ''' </summary>
    Public Property SizeInByte As Long
        Get
            If FileInfo_Obj IsNot Nothing Then
                Try
                    SizeInByte_lp = FileInfo_Obj.Length
                Catch
                    SizeInByte_lp = 0
                End Try
            End If
            Return SizeInByte_lp
        End Get
        Set(ByVal value As Long)
            SizeInByte_lp = value
        End Set
    End Property

    Public Sub New()
        ResetToDefaultData()
    End Sub

    Public Sub New(File_DPNE_p As String)
        ' The reset runs first, so the path assignment afterwards is what decides FileInfo_Obj.
        MyClass.New()
        Me.File_DPNE = File_DPNE_p
    End Sub


    Public Sub ResetToDefaultData()
        Me.File_DPNE = ""
        ' 1/1/1900 marks "no date" here, while CreationTimeDateTime_Get and LastWriteDateTime_Get
        ' use DateTime.MinValue instead.
        Me.DateLastAcces_datetime = #1/1/1900#
        Me.DateCreated_datetime = #1/1/1900#
        Me.SizeInByte = 0
        Me.Ex = Nothing
    End Sub

    Private File_DPNE_lp As String
    Public Property File_DPNE As String
        Get
            Return File_DPNE_lp
        End Get
        Set(ByVal value As String)
            Try
                ' In VB, Nothing <> "" is False, so Nothing is treated like an empty path. A file
                ' created after this assignment is not picked up until the path is assigned again.
                If value <> "" AndAlso System.IO.File.Exists(value) = True Then
                    Me.FileInfo_Obj = New System.IO.FileInfo(value)
                Else
                    Me.FileInfo_Obj = Nothing
                End If
            Catch
                Me.SizeInByte = 0
            End Try
            File_DPNE_lp = value
        End Set
    End Property
    Public ReadOnly Property File_D As String
        Get
            Return JF_ToolsFile.ParsePath_D(Me.File_DPNE)
        End Get
    End Property
    Public ReadOnly Property File_DP As String
        Get
            Return JF_ToolsFile.ParsePath_DP(Me.File_DPNE)
        End Get
    End Property
    Public ReadOnly Property File_NE As String
        Get
            Return JF_ToolsFile.ParsePath_NE(Me.File_DPNE)
        End Get
    End Property
    Public ReadOnly Property File_N As String
        Get
            Return JF_ToolsFile.ParsePath_N(Me.File_DPNE)
        End Get
    End Property
    Public ReadOnly Property File_E As String
        Get
            Return JF_ToolsFile.ParsePath_E(Me.File_DPNE)
        End Get
    End Property
    Public ReadOnly Property File_Exists As Boolean
        Get
            ' False when no file existed at assignment time.
            Return (Me.FileInfo_Obj IsNot Nothing) AndAlso Me.FileInfo_Obj.Exists
        End Get
    End Property
    Public ReadOnly Property CreationTimeDateTime_Get As DateTime
        Get
            If Me.FileInfo_Obj Is Nothing = False Then
                Return Me.FileInfo_Obj.CreationTime
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property
    Public ReadOnly Property LastWriteDateTime_Get As DateTime
        Get
            If Me.FileInfo_Obj Is Nothing = False Then
                Return Me.FileInfo_Obj.LastWriteTime
            Else
                Return DateTime.MinValue
            End If
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.File_DPNE
    End Function


End Class
End Namespace
