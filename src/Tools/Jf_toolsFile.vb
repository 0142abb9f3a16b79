Option Compare Text
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text


Namespace VALSALOR.Tools
''' <summary>
''' Shared file and path helpers. Most failures are returned as "", Nothing or a JF_Return_cls
''' instead of being thrown.
''' </summary>
Public Module JF_ToolsFile

    Public Const JF_IntegerReset As Integer = -214748364
    Public Const JF_LongReset As Long = -9223372036854775807L
    Public Const JF_DoubleReset As Double = -9.2233720368547758E+18

    ''' <summary>
    ''' Used as the "no date given" default. The date functions replace it with the current time.
    ''' </summary>
    Public Const JF_DateReset As Date = #1/1/1900#

    Function FileStreamGet(ByVal path_p As String, _
                           Optional ByVal mode_p As System.Nullable(Of System.IO.FileMode) = Nothing, _
                           Optional ByVal access_p As System.Nullable(Of System.IO.FileAccess) = Nothing, _
                           Optional ByVal share_p As System.Nullable(Of System.IO.FileShare) = Nothing, _
                           Optional ByVal timeout_p As System.Nullable(Of TimeSpan) = Nothing
                           ) As FileStream
        ' Defaults: open an existing file read-only with no sharing, and retry for 1000 ms.
        If mode_p Is Nothing Then mode_p = System.IO.FileMode.Open
        If access_p Is Nothing Then access_p = System.IO.FileAccess.Read
        If share_p Is Nothing Then share_p = System.IO.FileShare.None
        If timeout_p Is Nothing Then timeout_p = TimeSpan.FromMilliseconds(1000.0)

        ' The deadline uses the wall clock. Because the loop tests at the bottom, at least one
        ' open is tried even for a zero or negative timeout.
        Dim time0 As DateTime = Date.Now, timeEnd As DateTime = time0.Add(timeout_p.Value)
        Do
            Try
                ' FileNotFoundException and DirectoryNotFoundException derive from IOException, so
                ' a missing file is retried until the timeout as well. UnauthorizedAccessException
                ' and argument errors are not IOException and leave at once.
                Return New FileStream(path_p, mode_p.Value, access_p.Value, share_p.Value)
            Catch ex As System.IO.IOException
                Threading.Thread.Sleep(10)
            End Try
        Loop While Date.Now <= timeEnd
        ' Reached only after the last attempt failed with an IOException. That exception is not
        ' attached to this one.
        Throw New System.Exception("Timeout while open file '" & path_p & "'.")

    End Function

#Region "Find File"

    ''' <summary>
    ''' Internal used Function<br/>
    ''' Search first matching file in ,Root_DP, and all SubDir
    ''' </summary>
    ''' <param name="Root_DP"></param>
    ''' <param name="FileMasks"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="14.12.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function FileFindFirstFileInSubDir(ByVal Root_DP As String, ByVal FileMasks() As String) As String
        ' An empty root, no match or any error in the search, such as an unreadable subfolder,
        ' gives "". The first file is the first in GetFiles order; nothing is sorted.
        Dim fol As ReadOnlyCollection(Of String) = Nothing
        Try
            If Root_DP = "" Then
                fol = Nothing
            Else
                fol = My.Computer.FileSystem.GetFiles(Root_DP, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, FileMasks)
            End If
        Catch ex As Exception
            fol = Nothing
        End Try
        If fol IsNot Nothing AndAlso fol.Count > 0 Then
            Return fol.Item(0)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Return the First Matching File in ,Root_DP, and all SubDir
    ''' </summary>
    ''' <param name="Root_DP"></param>
    ''' <param name="FileMask"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="14.12.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function FileFindFirstFileInSubDir(ByVal Root_DP As String, ByVal FileMask As String) As String
        Return FileFindFirstFileInSubDir(Root_DP, New String() {FileMask})
    End Function

    ''' <summary>
    ''' Return the List of matching File paths or nothing
    ''' </summary>
    ''' <param name="Root_DP"></param>
    ''' <param name="FileMasks"></param>
    ''' <param name="FileIO_SearchOption">Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories,Microsoft.VisualBasic.FileIO.SearchOption.<br/> SearchTopLevelOnly</param>
    ''' <returns>Any file matching, at least empty list</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="13.10.2012">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function FileFindAllFilesInSubDir(ByVal Root_DP As String, ByVal FileMasks() As String, ByVal FileIO_SearchOption As Microsoft.VisualBasic.FileIO.SearchOption) As ReadOnlyCollection(Of String)
        ' Returns Nothing, never an empty collection, when nothing matches, the root is "" or the
        ' search throws. Callers must test for Nothing.
        Dim fol As ReadOnlyCollection(Of String)
        Try
            If Root_DP = "" Then
                fol = Nothing
            Else
                fol = My.Computer.FileSystem.GetFiles(Root_DP, FileIO_SearchOption, FileMasks)
            End If
            ' An empty result is turned into Nothing so that Nothing is the only "no files" value.
            If fol IsNot Nothing AndAlso fol.Count < 1 Then
                fol = Nothing
            End If
        Catch ex As Exception
            fol = Nothing
        End Try

        Return fol
    End Function

    ''' <summary>
    ''' Return the List of matching File paths or nothing
    ''' </summary>
    ''' <param name="Root_DP_p"></param>
    ''' <param name="FileMask_p"></param>
    ''' <param name="FileIO_SearchOption">Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories,Microsoft.VisualBasic.FileIO.SearchOption.<br/> SearchTopLevelOnly</param>
    ''' <returns>Any file matching, at least empty list</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="02.08.2012">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function FileFindAllFilesInSubDir(ByVal Root_DP_p As String, ByVal FileMask_p As String, ByVal FileIO_SearchOption As Microsoft.VisualBasic.FileIO.SearchOption) As ReadOnlyCollection(Of String)
        Return FileFindAllFilesInSubDir(Root_DP_p, New String() {FileMask_p}, FileIO_SearchOption)
    End Function

    ''' <summary>
    ''' Find the first matching file in based on Path_p or in %path% if no Path and return the full path file
    ''' </summary>
    ''' <param name="FileMask_NE_p">Exapmple *.exe</param>
    ''' <param name="Path_p">sample: c:\windows\</param>
    ''' <returns>Path with filename</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="07.03.2008">  </date>
    ''' <change>  </change>
    ''' <date value="09.08.2011">   </date>
    ''' <change>  remark line where stop first checking </change>
    ''' <date value="17.11.2011">   </date>
    ''' <change> add command line option in path </change>
    ''' <date value="23.06.2012">   </date>
    ''' <change> use my.computer.filesystem.getfiles with as filemask name exact as given </change>
    ''' History End
    ''' </history>
    Function FileFindInPath(ByVal FileMask_NE_p As String, Optional ByVal Path_p As String = "") As String
        ' When no path is given, the literal "%path%" is passed to StringEnvironValuesGet and its
        ' result is split on Path.PathSeparator.
        If Path_p = "" Then
            Path_p = "%path%"
        End If
        Path_p = JF_ToolsString.StringEnvironValuesGet(Path_p)
        For Each Pa As String In Path_p.Split(IO.Path.PathSeparator)
            ' Empty entries and folders that fail to list are skipped. The first folder in list
            ' order holding a match wins, and "" means no match.
            Try
                If Pa <> "" Then
                    For Each s As String In My.Computer.FileSystem.GetFiles(Pa, FileIO.SearchOption.SearchTopLevelOnly, New String() {FileMask_NE_p})
                        Return s
                    Next
                End If
            Catch ex As Exception
                'Ignore COE
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Return next file name based on filenumber in root, path root do not include<br/>
    ''' Look for matching files in Root_DP with names File_N_p and Filemask and older 2 digit numbers<br/>
    ''' Based on number of number chars it citys the next biger number or update directly the number chars
    ''' </summary>
    ''' <param name="Root_DP_p">No root path</param>
    ''' <param name="File_N_p">like file.txt</param>
    ''' <param name="FSearchMask_p">like *.csv</param>
    ''' <param name="NumFormat">Space FOrmat for Number part</param>
    ''' <returns>Sample:  File_N_p = "Test  " do not return c:\Test   \Test-12.csv<br/>
    ''' Return c:\Test \Test-12</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="03.08.2012">  </date>
    ''' <change> Change to lookfor filex only and get biggest number and create next file </change>
    ''' ''' <date value="26.06.2012">  </date>
    ''' <change>   </change>
    ''' History End
    ''' </history>
    Public Function File_DPN_GetNextNumIn_DP(ByVal Root_DP_p As String, ByVal File_N_p As String, _
                                            ByVal FSearchMask_p As String, Optional ByVal NumFormat As String = "00") As String

        Dim intN As Integer = 1
        Dim FN_num As String = intN.ToString(NumFormat)
        Try
            Dim Files As ReadOnlyCollection(Of String) = FileFindAllFilesInSubDir(Root_DP_p, File_N_p & FSearchMask_p, FileIO.SearchOption.SearchTopLevelOnly)
            If Files Is Nothing Then
                'nothing
            Else
                Dim MaxN As Integer = 0
                For Each f As String In Files
                    Try
                        ' The number part starts after Root_DP_p, one separator and File_N_p, so
                        ' Root_DP_p must be passed without a trailing separator and spelled as
                        ' GetFiles returns it, or the offset shifts. Example: root "C:\Out", name
                        ' "Log-", mask "*.csv", file "C:\Out\Log-07.csv" gives offset 6 + 1 + 4 =
                        ' 11 and the text "07.csv". Files whose text gives no number are skipped
                        ' by the catch and do not raise MaxN.
                        MaxN = Math.Max(MaxN, CInt(JF_ToolsString.StringFilterNumBeginnL(f.Substring(Root_DP_p.Length + 1 + File_N_p.Length), "")))
                    Catch ex As Exception
                        'Ignore No Number
                    End Try
                Next
                ' With a highest number of 7 and NumFormat "00" the result is "C:\Out\Log-08",
                ' with no extension. When nothing matches, or no file yields a number, the result
                ' ends in "01". A format narrower than the number does not cut it: 100 with "00"
                ' gives "100".
                intN = MaxN + 1
                FN_num = intN.ToString(NumFormat)
            End If
        Catch ex As Exception
            'Ignore EX
        End Try
        Return IO.Path.Combine(Root_DP_p, File_N_p & FN_num)
    End Function

#End Region

#Region "path file parts"

    ''' <summary>
    ''' Return the path root with Drive and server and share with out the last backslash<br/>
    ''' a relative path Return empty   
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' </history>
    Function ParsePath_D(ByVal Path_p As String) As String
        ' GetPathRoot gives "C:\" for "C:\x\y.txt", "\\srv\share" for a UNC path and "" for a
        ' relative path. The trailing separator is then removed, so "C:\" becomes "C:".
        Return IO.Path.GetPathRoot(Path_p).TrimEnd(System.IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Return only the Path without D and last part<br/>
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="26.01.2008">  </date>
    ''' <change>  </change>
    ''' <date value="31.10.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function ParsePath_P(ByVal Path_p As String) As String
        ' Mid is 1-based. The +2 skips the root and the separator after it. Example:
        ' "C:\Data\Sub\f.txt" has directory "C:\Data\Sub" and root "C:" (length 2), so Mid from 4
        ' gives "Data\Sub". For "\\srv\share\a\f.txt" the root has length 10 and the result is
        ' "a".
        Return Mid(IO.Path.GetDirectoryName(Path_p), Len(ParsePath_D(Path_p)) + 2)
    End Function

    ''' <summary>
    ''' Return only the extension with the '.'<br/>
    ''' If no extension return ""
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="26.01.2008">  </date>
    ''' <change>  </change>
    ''' <date value="31.10.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function ParsePath_E(ByVal Path_p As String) As String
        Return IO.Path.GetExtension(Path_p)
    End Function

    ''' <summary>
    ''' Return only the Name without the extension
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="26.01.2008">  </date>
    ''' <change>  </change>
    ''' <date value="31.10.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function ParsePath_N(ByVal Path_p As String) As String
        Return IO.Path.GetFileNameWithoutExtension(Path_p)
    End Function

    ''' <summary>
    ''' Return Path incl. the file with extension
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="26.01.2008">  </date>
    ''' <change>  </change>
    ''' <date value="31.10.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function ParsePath_DP(ByVal Path_p As String) As String
        Return IO.Path.GetDirectoryName(Path_p)
    End Function

    ''' <summary>
    ''' Return Path last part /Path
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="21.08.2008">  </date>
    ''' <change> New Function </change>
    ''' History End
    ''' </history>
    Function ParsePath_DPMinus1(ByVal Path_p As String) As String
        ' Example: "C:\a\b\f.txt" gives "C:\a". For "C:\a\b\" the trailing separator counts as one
        ' level, so the result is also "C:\a".
        Return ParsePath_DP(ParsePath_DP(Path_p))
    End Function

    ''' <summary>
    ''' Return the file with extension
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="31.10.2011">  </date>
    ''' <change> </change>
    ''' History End
    ''' </history>
    Function ParsePath_NE(ByVal Path_p As String) As String
        Return IO.Path.GetFileName(Path_p)
    End Function

    ''' <summary>
    ''' Return Path with out Extension<br/>
    ''' Path is without drive and last \<br/>
    ''' File is with out extension  
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="26.01.2008">  </date>
    ''' <change>  </change>
    ''' <date value="31.10.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function ParsePath_DPN(ByVal Path_p As String) As String
        ' Example: "C:\Temp\Test.txt" gives "C:\Temp\Test".
        Return IO.Path.Combine(ParsePath_DP(Path_p), ParsePath_N(Path_p))
    End Function

    ''' <summary>
    ''' Replace the last part of the path with a new name<br/>
    ''' Sample: 'c:\temp\old\olter.txt' => ParsePath_PTopReplace'c:\temp\new\olter.txt' 
    ''' </summary>
    ''' <param name="path_p">Full path with filename</param>
    ''' <param name="TopReplace">Name that replace the last part of the path befor the file</param>
    ''' <returns>path with repaced last part</returns>
    ''' <remarks>Sampe: 'c:\temp\old\olter.txt' => 'c:\temp\new\olter.txt' </remarks>
    ''' <history>
    ''' <date value="26.12.2011">  </date>
    ''' <change> </change>
    ''' <date value="28.05.2012">   </date>
    ''' <change>  check for last part befor file is not file id exist </change>
    ''' History End
    ''' </history>
    Function ParsePath_PTopReplace(ByVal path_p As String, ByVal TopReplace As String) As String
        ' The default result drops the file name: the parent of the folder plus TopReplace. The
        ' file name is appended again only when File_DP, File_NE and File_E are all non-empty.
        ' Example: "C:\temp\old\olter.txt" with "new" gives "C:\temp\new\olter.txt".
        Dim pathObj As New JF_FileDef_cls
        pathObj.File_DPNE = path_p
        Dim hstr As String = ""
        If path_p.EndsWith(CStr(System.IO.Path.DirectorySeparatorChar)) Then
            'path only 
            hstr = IO.Path.Combine(ParsePath_DPMinus1(path_p), TopReplace)
        Else
            'path and file
            hstr = IO.Path.Combine(ParsePath_DPMinus1(path_p), TopReplace) 'with empty filename
            If pathObj.File_DP <> "" And pathObj.File_NE <> "" And pathObj.File_E <> "" Then
                'filename exist
                hstr = IO.Path.Combine(IO.Path.Combine(ParsePath_DPMinus1(path_p), TopReplace), pathObj.File_NE)
            End If
            ' With no extension the last part is taken as a folder. The added separator makes
            ' ParsePath_DPMinus1 strip just that part, so "C:\temp\old" with "new" gives
            ' "C:\temp\new". A file name without an extension is treated the same way.
            If pathObj.File_DP <> "" And pathObj.File_E = "" Then _
            hstr = IO.Path.Combine(ParsePath_DPMinus1(path_p & CStr(System.IO.Path.DirectorySeparatorChar)), TopReplace)
        End If
        Return hstr
    End Function

    ''' <summary>
    ''' Return only Path without Drive and last part with filename
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="06.06.2013">  </date>
    ''' <change> </change>
    ''' History End
    ''' </history>
    Function ParsePath_PTopNE(ByVal path_p As String) As String
        ' Example: "C:\a\b\f.txt" gives "b\f.txt".
        Dim res As String = ParsePath_PTop(path_p) & System.IO.Path.DirectorySeparatorChar & ParsePath_NE(path_p)
        If res Is Nothing Then
            res = ""
        End If
        Return res
    End Function

    ''' <summary>
    ''' Return only Path without Drive and last part
    ''' </summary>
    ''' <param name="path_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="22.02.2012">  </date>
    ''' <change> </change>
    ''' History End
    ''' </history>
    Function ParsePath_PTop(ByVal path_p As String) As String
        ' For a root such as "C:\", GetDirectoryName gives Nothing. That passes through
        ' GetFileNameWithoutExtension and is turned into "" here.
        Dim res As String = ParsePath_N(ParsePath_DP(path_p))
        If res Is Nothing Then
            res = ""
        End If
        Return res
    End Function

    ''' <summary>
    ''' ' Insert a pathpart new befor file<br/>
    ''' C:\Path\File<br/>
    ''' ParsePath_PInsertTP  (TP = "Temp") give => C:\Path\Temp\File
    ''' </summary>
    ''' <param name="Path_p">Full Path</param>
    ''' <param name="TP">New Path for insert</param>
    ''' <returns>C:\Path\TP\File</returns>
    ''' <remarks>If no TP then return path & filename ( with \ befor </remarks>
    ''' <history>
    ''' ''' <date value="02.02.2010">  </date>
    ''' <change>   </change>
    ''' History End
    ''' </history>
    Function ParsePath_PInsertTP(ByVal Path_p As String, ByVal TP As String) As String
        ' The added separator lets Combine join TP after the folder. An empty TP gives the folder,
        ' a separator and the name. A rooted TP replaces the folder completely, since Combine
        ' starts over at a rooted part. Example: "C:\Path\File.txt" with "Temp" gives
        ' "C:\Path\Temp\File.txt".
        Return IO.Path.Combine(IO.Path.Combine(ParsePath_DP(Path_p) & CStr(IO.Path.DirectorySeparatorChar), TP), ParsePath_NE(Path_p))
    End Function

#End Region

    ''' <summary>
    ''' Returns a new string in which additional name extension are added at the end off the filename
    ''' </summary>
    ''' <param name="Path_p"></param>
    ''' <param name="NameExtendAtEnd">Name that will be add at end off the filename</param>
    ''' <returns>New File name</returns>
    ''' <remarks>Path C:\Temp\Test.txt with nameextend "New" => C:\Temp\TestNew.Txt</remarks>
    ''' <history>
    ''' ''' <date value="14.12.2011">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function ParsePath_NExtendAtEnd(ByVal Path_p As String, ByVal NameExtendAtEnd As String) As String
        ' Example: "C:\Temp\Test.txt" with "New" gives "C:\Temp\TestNew.txt".
        Return ParsePath_DPN(Path_p) & NameExtendAtEnd & ParsePath_E(Path_p)
    End Function

    ''' <summary>
    ''' Replace Filename Extension with ExtensionNew<br/>
    ''' {"." is add if not exist in ExtensionNew}<br/>
    ''' Sample: "txt" => ".txt" 
    ''' </summary>
    ''' <param name="Path_p">Existing filepath to which a time extend have to be add</param>
    ''' <param name="ExtensionNew">Extension without point</param>
    ''' <returns>New File name</returns>
    ''' <remarks>path "c:\temp\test.txt",exten New="bak" give c:\temp\teest.bak </remarks>
    ''' <history>
    ''' <date value="25.02.2012">  </date>
    ''' <change> </change>
    ''' History End
    ''' </history>
    Function ParsePath_E_Replace(Path_p As String, ExtensionNew As String) As String
        ' All leading dots are removed before one is added, so "bak", ".bak" and "..bak" all give
        ' ".bak". An empty value leaves a trailing dot.
        Return ParsePath_DPN(Path_p) & "." & CStr(ExtensionNew).TrimStart("."c)
    End Function

#Region "DateTime"
    ''' <summary>
    ''' Returns a new string in which date time extend is added<br/>
    ''' {The new format DateTimeFormat: "-YYMMDD_hhmm..." is insert between path and extension}
    ''' </summary>
    ''' <param name="FileIn_DPNE">Full path and filename</param>
    ''' <param name="DateTime_in">Optional value, to overwrite the timestamp in the extend by this time(appropriate DateTimeForFileExtend_ienum) if not default, else Date.now is used</param>
    ''' <param name="DateTimeForFileExtend_ienum">(Optional) Format type of the date extend time format. 
    ''' If not Format_YYMMDDHM is used with '-' insert between hh and mm<br/>
    ''' sample path: c:\temp\test.txt, DateTime_in = 31.12.2011, extend = "YYMMDD" => "c:\temp\test-111231.txt"</param>
    ''' <returns>New File name</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="14.12.2011">  </date>
    ''' <change>  </change>
    ''' <date value="26.04.2012">   </date>
    ''' <change> add '_' befor datetime in filename </change>
    ''' <date value="20.06.2012">   </date>
    ''' <change> Default for DateTime_in change to 1900.1.1, add Format_YYMMDDHMS option</change>
    ''' History End
    ''' </history>
    Function ParsePath_NExtendWithDateAndTime(ByVal FileIn_DPNE As String, Optional ByVal DateTime_in As Date = JF_DateReset, Optional ByVal DateTimeForFileExtend_ienum As DateTimeFormat_enum = JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHM) As String
        ' Example: "c:\temp\test.txt" at 31.12.2011 14:05 with the default format gives
        ' "c:\temp\test_2011-12-31_14-05.txt".
        Return ParsePath_DPN(FileIn_DPNE) & "_" & DateTimeForFileExtend(DateTime_in, DateTimeForFileExtend_ienum) _
        & ParsePath_E(FileIn_DPNE)
    End Function

    ''' <summary>
    ''' Returns a file extend string contening date in file format<br/>
    ''' sample: "-YY" =>"-16" based on parameter <br/>
    ''' </summary>
    ''' <param name="DateTime_p">If not default Date time (1900.1.1) the given value is used for extend createion else = Date.now value is used </param>
    ''' <param name="DateTimeFormat_enum_p">(Optional) format of the filename time part</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="14.12.2011">  </date>
    ''' <change>  </change>
    ''' <date value="09.04.2012">   </date>
    ''' <change> don t use verticale bar insert in filename, use - instead </change>
    ''' <date value="26.04.2012">   </date>
    ''' <change> use . instead - befor mm and ss, format YY-MM-DD_HH-mm-ss</change>
    ''' <date value="20.06.2012">   </date>
    ''' <change>  Default for DateTime_p change to 1900.1.1, add Format_YYMMDDHMS option</change>
    ''' </history>
    Function DateTimeForFileExtend(ByVal DateTime_p As Date, Optional ByVal DateTimeFormat_enum_p As DateTimeFormat_enum = JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHM) As String

        ' JF_DateReset marks "no date given" and is replaced by the current local time. A real
        ' value of 1.1.1900 00:00 therefore cannot be formatted.
        If DateTime_p = JF_DateReset Then
            DateTime_p = Now
        End If

        Dim res As String

        res = DateTime_p.Year.ToString & "-" _
                          & DateTime_p.Month.ToString.PadLeft(2, "0"c) & "-" _
                          & DateTime_p.Day.ToString.PadLeft(2, "0"c)
        ' The checks compare the enum's numeric value, so each higher value adds a part. 1 gives
        ' the date, 2 adds the hour, 4 the minute, and 8 and 16 the second. A new enum value must
        ' keep this order. Example: 2011-12-31 14:05:09 with 8 gives "2011-12-31_14-05-09".
        If DateTimeFormat_enum.Format_YYMMDDH <= DateTimeFormat_enum_p Then
            res &= "_" & DateTime_p.Hour.ToString.PadLeft(2, "0"c)
        End If
        If DateTimeFormat_enum.Format_YYMMDDHM <= DateTimeFormat_enum_p Then
            res &= "-" & DateTime_p.Minute.ToString.PadLeft(2, "0"c)
        End If
        If DateTimeFormat_enum.Format_YYMMDDHMS <= DateTimeFormat_enum_p Then
            res &= "-" & DateTime_p.Second.ToString.PadLeft(2, "0"c)
        End If
        Return res

    End Function

    ''' <summary>
    ''' Returns a number string based on parameter the time part<br/>
    ''' sample: return "160101" replace the => "-YY"<br/>
    ''' format DateTimeFormat_enum_p then extend => output
    ''' </summary>
    ''' <param name="DateTime_p">If not default Date time (1900.1.1) the given value is used for the number creation  else = Date.now value is used </param>
    ''' <param name="DateTimeFormat_enum_p">(Optional) format of the filename time part</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="14.12.2011">  </date>
    ''' <change>  </change>
    ''' <date value="09.04.2012">   </date>
    ''' <change> don t use verticale bar insert in filename, use - instead </change>
    ''' <date value="26.04.2012">   </date>
    ''' <change> don t return bar insert in filename, just return yymmdd or...</change>
    ''' <date value="20.06.2012">   </date>
    ''' <change>  Default for DateTime_p change to 1900.1.1, add Format_YYMMDDHMS option, </change>
    ''' </history>
    Function DateTimeCompact(ByVal DateTime_p As Date, Optional ByVal DateTimeFormat_enum_p As DateTimeFormat_enum = JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHM) As String
        If DateTime_p = JF_DateReset Then
            DateTime_p = Now
        End If

        ' Substring(2) keeps the last two digits of a four-digit year. Example: 2011-12-31 14:05
        ' with 4 gives "1112311405", and with 8 at second 09 gives "111231140509".
        Dim res As String = DateTime_p.Year.ToString.Substring(2) _
                          & DateTime_p.Month.ToString.PadLeft(2, "0"c) _
                          & DateTime_p.Day.ToString.PadLeft(2, "0"c)
        If DateTimeFormat_enum.Format_YYMMDDH <= DateTimeFormat_enum_p Then
            res &= DateTime_p.Hour.ToString.PadLeft(2, "0"c)
        End If
        If DateTimeFormat_enum.Format_YYMMDDHM <= DateTimeFormat_enum_p Then
            res &= DateTime_p.Minute.ToString.PadLeft(2, "0"c)
        End If
        If DateTimeFormat_enum.Format_YYMMDDHMS <= DateTimeFormat_enum_p Then
            res &= DateTime_p.Second.ToString.PadLeft(2, "0"c)
        End If
        ' Value 16 throws away the compact parts built above and returns the separated form, for
        ' example "2011-12-31_14-05-09".
        If DateTimeFormat_enum.Format_YYYY_MM_DD_H_M_S <= DateTimeFormat_enum_p Then
            res = DateTime_p.Year.ToString & "-" _
                          & DateTime_p.Month.ToString.PadLeft(2, "0"c) & "-" _
                           & DateTime_p.Day.ToString.PadLeft(2, "0"c) _
                           & "_" _
                           & DateTime_p.Hour.ToString.PadLeft(2, "0"c) & "-" _
                           & DateTime_p.Minute.ToString.PadLeft(2, "0"c) & "-" _
                           & DateTime_p.Second.ToString.PadLeft(2, "0"c) _
                           & ""
        End If
        Return res
    End Function


    ''' <summary>
    ''' Formate given Date to one of three date part forms<br/>
    ''' samle: DateTimeFormat2_enum.DDMMYYHM is  "20.06.12 22:30" 
    ''' </summary>
    ''' <param name="DateTime_p">Date to format</param>
    ''' <param name="DateTimeFormat2_p">Type of formatting</param>
    ''' <returns>string formated</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="20.06.2012">  </date>
    ''' <change>  </change>
    ''' History End
    ''' </history>
    Function DateTimeFormat(ByVal DateTime_p As Date, ByVal DateTimeFormat2_p As DateTimeFormat2_enum) As String
        Dim res As String = ""
        Select Case DateTimeFormat2_p
            Case DateTimeFormat2_enum.DDMMYY
                ' In a custom format ':' is the current culture's time separator and "tt" its
                ' AM/PM designator, so the output can vary by culture.
                res = String.Format("{0:dd.MM.yy}", DateTime_p)
            Case DateTimeFormat2_enum.DDMMYYH
                res = String.Format("{0:dd.MM.yy HH}", DateTime_p)
            Case DateTimeFormat2_enum.DDMMYYHM
                res = String.Format("{0:dd.MM.yy HH:mm}", DateTime_p)
            Case DateTimeFormat2_enum.DDMMYYHMS
                res = String.Format("{0:dd.MM.yy HH:mm:ss}", DateTime_p)
            Case DateTimeFormat2_enum.DDMMYYHMSMS
                res = String.Format("{0:dd.MM.yy hh:mm:ss.fff tt}", DateTime_p)
            ' An undefined enum value falls back to the date-only form.
            Case Else
                res = String.Format("{0:dd.MM.yy}", DateTime_p)
        End Select
        Return res
    End Function

#End Region

    ''' <summary>
    ''' Set the given creation, last write and last access time of a file
    ''' </summary>
    ''' <param name="File_DPNE">Full path and filename</param>
    ''' <param name="CreationTimeNew_p">New creation time or nothing</param>
    ''' <param name="LastWriteTimeNew_p">New last write time or nothing</param>
    ''' <param name="LastAccessTimeNew_p">New last access time or nothing</param>
    ''' <returns>true if sucessfull else false with Result exeption defined</returns>
    ''' <remarks></remarks>
    Function JF_Filetouch(ByVal File_DPNE As String, ByVal CreationTimeNew_p As System.Nullable(Of Date), ByVal LastWriteTimeNew_p As System.Nullable(Of Date), ByVal LastAccessTimeNew_p As System.Nullable(Of Date)) As JF_Return_cls
        Dim res As New JF_Return_cls
        Try
            Dim fsi As System.IO.FileSystemInfo = New System.IO.FileInfo(File_DPNE)
            With fsi
                ' A Nothing time leaves that stamp unchanged. Times are set as local time.
                If CreationTimeNew_p.HasValue Then
                    .CreationTime = CreationTimeNew_p.Value
                End If
                If LastWriteTimeNew_p.HasValue Then
                    .LastWriteTime = LastWriteTimeNew_p.Value
                End If
                If LastAccessTimeNew_p.HasValue Then
                    .LastAccessTime = LastAccessTimeNew_p.Value
                End If
            End With
            res.Ex = Nothing
            res.ReturnBol = True
        Catch ex As Exception
            res.Ex = ex
            res.ReturnBol = False
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Delete the file and return True if it does not exist any more
    ''' </summary>
    ''' <param name="File_DPNE_p">Full path and filename</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function FileDelete(ByVal File_DPNE_p As String) As Boolean
        ' File.Delete does not throw for a missing file, so a missing file returns True. Access or
        ' lock errors are not caught here.
        IO.File.Delete(File_DPNE_p)
        If Not IO.File.Exists(File_DPNE_p) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Return True if file is written sucessfull
    ''' Delete file if exist<br/>
    ''' Insert a list as String in File  
    ''' </summary>
    ''' <param name="StringList_p">Text line list</param>
    ''' <param name="File_DPNE">Full path and filename</param>
    ''' <returns>true if filewrite sucessfull else false with Result exeption defined</returns>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="20.01.2008">  </date>
    ''' <change>   </change>
    ''' <date value="12.10.2011">  </date>
    ''' <change>  new new result </change>
    ''' <date value="16.06.2012">  </date>
    ''' <change>  add encoding option </change>
    ''' <date value="20.06.2012">  </date>
    ''' <change>  bug in append encoding option </change>
    ''' History End
    ''' </history>
    Function StringListWriteToFile(ByVal StringList_p As List(Of String), ByVal File_DPNE As String, ByVal append As Boolean, ByVal encoding_p As System.Text.Encoding) As JF_Return_cls

        Dim res As New JF_Return_cls
        Try
            Dim TextInsert As String = ""
            For Each Line As String In StringList_p
                ' Every line, including the last, is followed by vbNewLine, so the file ends with
                ' a line break. An empty list writes an empty text.
                TextInsert &= Line & vbNewLine
            Next
            TextInsert.TrimEnd(vbNewLine.ToCharArray)
            ' append False replaces the whole file.
            My.Computer.FileSystem.WriteAllText(File_DPNE, TextInsert, append, encoding_p)
            res.ReturnBol = True
        Catch ex As Exception
            res.ReturnBol = False
            res.Ex = ex
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Set or remove the given attributes on all files in Dir_DP_p and all SubDir
    ''' </summary>
    ''' <param name="Dir_DP_p">Root directory</param>
    ''' <param name="SetAttr">True to set the attributes, False to remove them</param>
    ''' <param name="attributes_p">Attributes to change</param>
    ''' <returns>Result with last exeption if any</returns>
    ''' <remarks></remarks>
    Function DirAllFilesEditAttr(ByVal Dir_DP_p As String, ByVal SetAttr As Boolean, ByVal attributes_p As System.IO.FileAttributes) As JF_Return_cls
        Dim res As New JF_Return_cls
        ' If GetFiles fails anywhere in the tree, the whole list is Nothing and no file is
        ' changed.
        Dim Files As ReadOnlyCollection(Of String) = FileFindAllFilesInSubDir(Dir_DP_p, New String() {"*.*"}, FileIO.SearchOption.SearchAllSubDirectories)
        If Files IsNot Nothing Then
            For Each f As String In Files
                Try
                    Dim attrOld As System.IO.FileAttributes = IO.File.GetAttributes(f)
                    Dim attrNew As System.IO.FileAttributes
                    If SetAttr Then
                        ' Setting ORs the flags in and clearing masks them out. Example:
                        ' ReadOnly|Archive with ReadOnly cleared leaves Archive.
                        attrNew = attrOld Or attributes_p
                    Else
                        attrNew = attrOld And Not attributes_p
                    End If
                    ' Files that already have the wanted attributes are not written.
                    If attrOld <> attrNew Then
                        IO.File.SetAttributes(f, attrNew)
                    End If
                Catch ex As Exception
                    ' A failing file does not stop the loop. Only the last exception is kept.
                    res.Ex = ex
                End Try
            Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' Delete the directory with all content<br/>
    ''' If the first try fails, the read only attributes are removed and it is tried again
    ''' </summary>
    ''' <param name="Dir_DP_p">Directory to delete</param>
    ''' <param name="FileIO_RecycleOption_p"></param>
    ''' <returns>True if the directory does not exist any more</returns>
    ''' <remarks></remarks>
    Function DirDelete(ByVal Dir_DP_p As String, ByVal FileIO_RecycleOption_p As Microsoft.VisualBasic.FileIO.RecycleOption) As JF_Return_cls
        Dim res As New JF_Return_cls
        ' A missing folder counts as deleted.
        If Not My.Computer.FileSystem.DirectoryExists(Dir_DP_p) Then
            res.ReturnBol = True
        Else
            Try
                Try
                    My.Computer.FileSystem.DeleteDirectory(Dir_DP_p, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    res.ReturnBol = True
                    ' On success the first attempt returns here, and no attributes are touched.
                    Return res
                Catch ex1 As Exception
                    res.ExUp = True
                    res.Ex = ex1
                End Try
                ' Only after a failure are ReadOnly flags cleared in the whole tree and the delete
                ' tried again. A successful retry clears the first exception through
                ' ResetResultValuesToOk.
                DirAllFilesEditAttr(Dir_DP_p, False, System.IO.FileAttributes.ReadOnly)
                My.Computer.FileSystem.DeleteDirectory(Dir_DP_p, FileIO.DeleteDirectoryOption.DeleteAllContents)
                res.ResetResultValuesToOk()
            Catch ex As Exception
                res.ExUp = True
                res.Ex = ex
            End Try
            ' The returned flag follows only whether the folder still exists, not which exceptions
            ' were caught.
            If Not My.Computer.FileSystem.DirectoryExists(Dir_DP_p) Then
                res.ReturnBol = True
            Else
                res.ReturnBol = False
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Create the directory if it does not exist
    ''' </summary>
    ''' <param name="Dir_DP">Directory to create</param>
    ''' <returns>True if the directory exists or is created</returns>
    ''' <remarks></remarks>
    Function DirCreate(ByVal Dir_DP As String) As JF_Return_cls
        Dim res As New JF_Return_cls
        If Not My.Computer.FileSystem.DirectoryExists(Dir_DP) Then
            Try
                ' CreateDirectory also creates missing parent folders.
                My.Computer.FileSystem.CreateDirectory(Dir_DP)
                res.ReturnBol = True
            Catch ex As Exception
                res.Ex = ex
            End Try
        Else
            res.ReturnBol = True
        End If
        Return res
    End Function

    ''' <summary>
    ''' Replace every char that is not 0-9, A-Z, a-z, '_', '.' or '-' with ReplaceString_p
    ''' </summary>
    ''' <param name="FileName_DPNE_p">File name</param>
    ''' <param name="ReplaceString_p">Replacement for forbidden chars</param>
    ''' <returns>Cleaned file name or "" if empty</returns>
    ''' <remarks></remarks>
    Function FileNameRemoveForbiddenChars(ByVal FileName_DPNE_p As String, Optional ByVal ReplaceString_p As String = "_") As String
        Dim sb As New StringBuilder
        If String.IsNullOrEmpty(FileName_DPNE_p) Then
            Return ""
        End If
        For Each c As Char In FileName_DPNE_p
            Dim code As Integer = Asc(c)
            ' And binds tighter than Or, so each range test stays grouped. Only digits, A to Z, a
            ' to z, '_', '.' and '-' are kept. '\' and ':' are replaced as well, so a full path
            ' turns into one name: "C:\a b.txt" gives "C__a_b.txt".
            If code >= 48 And code <= 57 Or code >= 65 And code <= 90 Or code >= 97 And code <= 122 Or code = 95 Or code = 46 Or code = 45 Then
                sb.Append(c)
            Else
                ' The replacement may be "" to drop chars or longer than one char.
                sb.Append(ReplaceString_p)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Return only content on file in a list of string, evety string is a line<br/>
    ''' FileRead_boolOld it to 3sec old lines
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' ''' <date value="20.01.2008">  </date>
    ''' <change>FileRead_boolOld after 3 minutes </change>
    ''' <date value="23.06.2011">  </date>
    ''' <change>include of extended text processing </change>
    ''' <date value="13.07.2011">  </date>
    ''' <change> function add property To List and description </change>
    ''' <date value="10.10.2011">  </date>
    ''' <change>  ResetToDefaultVaule initial </change>
    ''' <date value="14.10.2011">  </date>
    ''' <change> make addrange and add valid for list and String </change>
    ''' <date value="03.08.2016">  </date>
    ''' <change> add coutline to reset</change>
    ''' History End
    ''' </history>
    Public Class JF_FileProcessing_cls
        Private FileRead_processed As Boolean = False
        Property StringTemp As String

        Property FileDef As New JF_FileDef_cls

        Public Sub New(ByVal file_DPNE_p As String)
            FileDef.File_DPNE = file_DPNE_p
            ResetToDefaultVaule()
        End Sub

        Public Sub ResetToDefaultVaule()
            ListOfString.Clear()
            csv_Obj_lp.csvLines.Clear()
            FileRead_processed = False
            ResetToDefaultVaule_TextLinesProcess()
        End Sub

        ''' <summary>
        ''' Reset working variables
        ''' </summary>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="16.08.2012">  </date>
        ''' <change> reset now all </change>
        ''' History End
        ''' </history>
        Public Sub ResetToDefaultVaule_TextLinesProcess()
            ListOfString_TextString_processed = False
            ListOfString_LinesWithOutEmpty_TextLines_processed = False
            ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed = False
            ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed = False
        End Sub

        Private ListOfString_LinesWithOutEmpty_TextLines_processed As Boolean

        ''' <summary>
        ''' without empty lines<br/>
        ''' Workvalue, not reset at new processing 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="16.08.2012">  </date>
        ''' <change> new </change>
        ''' History End
        ''' </history>
        ReadOnly Property ListOfString_LinesWithOutEmpty_TextLines() As List(Of String)
            Get
                ' A Static local in an instance property exists once per object, so each object
                ' keeps its own cache. Each view is rebuilt only while its processed flag is
                ' False, and ResetToDefaultVaule_TextLinesProcess clears all four flags.
                Static work As New List(Of String)
                If Not ListOfString_LinesWithOutEmpty_TextLines_processed Then
                    work.Clear()
                    If ListOfString IsNot Nothing Then
                        For Each s As String In ListOfString
                            ' Lines holding only white space count as empty. Kept lines are stored
                            ' untrimmed.
                            If s.Trim <> "" Then
                                work.Add(s)
                            End If
                        Next
                    End If
                    ListOfString_LinesWithOutEmpty_TextLines_processed = True
                End If
                Return work
            End Get
        End Property

        ''' <summary>
        ''' without empty lines and don t start with ';' and trim()<br/>
        ''' Lines are concat with "\r\n" and remove last "\r\n" if exist<br/>
        ''' Workvalue, not reset at new processing 
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="16.08.2012">  </date>
        ''' <change> new </change>
        ''' History End
        ''' </history>
        ReadOnly Property ListOfString_LinesWithOutEmpty_TextString() As String
            Get
                Static work As String = ""

                    work = ""
                    For line_num As Integer = 0 To ListOfString_LinesWithOutEmpty_TextLines.Count - 1
                        If line_num > 0 Then
                            work &= vbNewLine
                        End If
                        work &= ListOfString_LinesWithOutEmpty_TextLines.Item(line_num)
                    Next
                Return work.TrimEnd
            End Get
        End Property

        Private ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed As Boolean
        ''' <summary>
        ''' without empty and not start with ';' Lines and with trim() Lines as a string with vbnewlines Lines<br/>
        ''' Workvalue, reset at new processing with ListOfString_lp
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="05.08.2012">  </date>
        ''' <change>  </change>
        ''' History End
        ''' </history>
        ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOut_TextLines() As List(Of String)
            Get
                Static work As New List(Of String)
                If Not ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed Then
                    work.Clear()
                    If ListOfString IsNot Nothing Then
                        For Each s As String In ListOfString
                            ' A line is a comment when its first non-blank char is ';'. Kept lines
                            ' are stored untrimmed.
                            If s IsNot Nothing AndAlso s.Trim <> "" AndAlso Not s.Trim.StartsWith(";") Then
                                work.Add(s)
                            End If
                        Next
                    End If
                    ListOfString_LinesWithOutEmptyOrCommentOut_TextLines_processed = True
                End If
                Return work
            End Get
        End Property

        ''' <summary>
        ''' Trimed and not empty and not start wuith ';' data joined with vbnewline, but not ater the last line
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="05.08.2012">  </date>
        ''' <change> </change>
        ''' History End
        ''' </history>
        ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOut_TextString() As String
            Get
                Static work As String = ""
                    work = ""
                    For line_num As Integer = 0 To ListOfString_LinesWithOutEmptyOrCommentOut_TextLines.Count - 1
                        If line_num > 0 Then work &= vbNewLine
                        work &= ListOfString_LinesWithOutEmptyOrCommentOut_TextLines.Item(line_num)
                    Next
                Return work.TrimEnd
            End Get
        End Property

        ''' <summary>
        ''' without empty lines and don t start with ';' and trim() and some text in ';'<br/>
        ''' Workvalue, reset at new processing with ListOfString_lp
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="16.08.2012">  </date>
        ''' <change> new </change>
        ''' History End
        ''' </history>
        Private ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed As Boolean
        ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines() As List(Of String)
            Get
                Static work As New List(Of String)
                If Not ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed Then
                    work.Clear()
                    For Each s As String In ListOfString_LinesWithOutEmptyOrCommentOut_TextLines
                        ' Tabs become spaces, then everything from the first ';' on is cut and the
                        ' rest is trimmed. Example: "  key = 5 ;note" gives "key = 5". A ';'
                        ' inside a value cuts the line there too.
                        work.Add(s.Replace(vbTab, " ").Trim.Split(";"c)(0).Trim)
                    Next
                    ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines_processed = True
                End If
                Return work
            End Get

        End Property

        ''' <summary>
        ''' Trimed and not empty and not start wuith ';' data joined with vbnewline, but not ater the last line
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="05.08.2012">  </date>
        ''' <change> </change>
        ''' History End
        ''' </history>
        ReadOnly Property ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString() As String
            Get
                Static work As String = ""
                    work = ""
                    For line_num As Integer = 0 To ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines.Count - 1
                        If line_num > 0 Then work &= vbNewLine
                        work &= ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines.Item(line_num)
                    Next
                Return work.TrimEnd
            End Get
        End Property

        Private ListOfString_lp As New List(Of String)

        ''' <summary>
        ''' Returns the list of string as a reference
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="06.08.2012">  </date>
        ''' <change> </change>
        ''' History End
        ''' </history>
        ReadOnly Property ListOfString() As List(Of String)
            Get
                ' This is the live list and not a copy. Changes made through it do not clear the
                ' processed flags or the csv rows. ListOfString_AddString and
                ' ListOfString_AddRange do clear the flags.
                Return ListOfString_lp
            End Get
        End Property

        Private ListOfString_TextString_processed As Boolean

        ReadOnly Property ListOfString_TextString() As String
            Get
                Static work As String = ""
                If Not ListOfString_TextString_processed Then
                    work = ""
                    For line_num As Integer = 0 To ListOfString.Count - 1
                        If line_num > 0 Then work &= vbNewLine
                        work &= ListOfString(line_num)
                    Next
                    ' TrimEnd drops trailing empty lines and trailing blanks of the last line.
                    ' Example: {"a", "b", ""} gives "a" & vbNewLine & "b".
                    work = work.TrimEnd
                    ListOfString_TextString_processed = True
                End If
                Return work
            End Get
        End Property

        Sub ListOfString_AddString(ByVal AddTextLine_p As String)
            ' Nothing is ignored, so ReadLine at end of stream adds no line. The flags are cleared
            ' before the add so the next view read sees the new line.
            If AddTextLine_p IsNot Nothing Then
                ResetToDefaultVaule_TextLinesProcess()
                ListOfString.Add(AddTextLine_p)
            End If
        End Sub

        Sub ListOfString_AddRange(ByVal AddRange_p As List(Of String))
            If AddRange_p IsNot Nothing Then
                ResetToDefaultVaule_TextLinesProcess()
                ListOfString.AddRange(AddRange_p)
            End If
        End Sub

        ''' <summary>
        ''' Count is an Integer, widened to Long.
        ''' </summary>
        ReadOnly Property nLines() As Long
            Get
                Return ListOfString.Count
            End Get
        End Property

        ''' <summary>
        ''' Contains all major result of function or property processing
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="10.10.2011">  </date>
        ''' <change>  </change>
        ''' History End
        ''' </history>
        Property Result As New JF_Return_cls

        ''' <summary>
        ''' Read all at once from disk<br/>
        ''' <b>Attention:</b> Exist file must have been empty else exeption
        ''' </summary>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="14.10.2011">  Move from FileRead to here, add result</date>
        ''' <change>  Make read only if file is empty or lock by other application</change>
        ''' History End
        ''' </history>
        Sub FileReadAllText()
            ' Without an encoding, code page 1252 is used. The write overloads use the same
            ' default.
            FileReadAllText(System.Text.Encoding.GetEncoding(1252))
        End Sub

        ''' <summary>
        '''  Read all at once from disk<br/>
        ''' <b>Attention:</b> Exist file must have been empty else exeption
        ''' </summary>
        ''' <param name="Encoding_p">Encoding of file to read in</param>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="08.11.2013">  </date>
        ''' <change> Add encoding option </change>
        ''' History End
        ''' </history>
        Sub FileReadAllText(ByVal Encoding_p As System.Text.Encoding)
            Try
                ' The list, the csv rows and all cached views are cleared first, so a second read
                ' replaces the content and does not add to it.
                ResetToDefaultVaule()
                Dim fr As System.IO.StreamReader = My.Computer.FileSystem.OpenTextFileReader(FileDef.File_DPNE, Encoding_p)
                Do
                    ' ReadLine runs once before EndOfStream is checked. For an empty file it
                    ' returns Nothing, which ListOfString_AddString ignores, so an empty file
                    ' gives an empty list and not one empty line.
                    ListOfString_AddString(fr.ReadLine)
                Loop Until fr.EndOfStream()
                fr.Close()
                Result.ResetResultValuesToOk()
            Catch ex As Exception
                ' On any failure the partly read lines are dropped again, so the list is never
                ' left half filled.
                ResetToDefaultVaule()
                Result.ReturnBol = False
                Result.Ex = ex
            End Try
        End Sub

        ''' <summary>
        ''' Write whole listt to File_DPNE
        ''' </summary>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="01.02.2012">  </date>
        ''' <change>  </change>
        ''' <date value="02.08.2012">   </date>
        ''' <change> add encoding option </change>
        ''' History End
        ''' </history>
        Sub FileWriteAllText(ByVal AppendFile As Boolean)
            FileWriteAllText(Me.FileDef.File_DPNE, ListOfString, System.Text.Encoding.GetEncoding(1252), AppendFile)
        End Sub

        Sub FileWriteAllText(ByVal File_DPNE As String, ByVal AppendFile As Boolean)
            FileWriteAllText(File_DPNE, ListOfString, System.Text.Encoding.GetEncoding(1252), AppendFile)
        End Sub

        ''' <summary>
        ''' Write whole listt to File_DPNE
        ''' </summary>
        ''' <param name="File_DPNE_p">Name new file to write in</param>
        ''' <param name="StringList_p">List to write in File</param>
        ''' <param name="Encoding_p">Encoding of new file create</param>
        ''' <param name="AppendFile_p">If True then new lines are added, else the hole file is new made</param>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="01.02.2012">  </date>
        ''' <change>  </change>
        ''' <date value="02.08.2012">   </date>
        ''' <change> add encoding option </change>
        ''' History End
        ''' </history>
        Sub FileWriteAllText(ByVal File_DPNE_p As String, ByVal StringList_p As List(Of String), ByVal Encoding_p As Text.Encoding, ByVal AppendFile_p As Boolean)
            Try
                Dim fw As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(File_DPNE_p, AppendFile_p, Encoding_p)
                For Each InsertLine As String In StringList_p
                    ' WriteLine ends every line, including the last, with a line break.
                    fw.WriteLine(InsertLine)
                Next
                fw.Close()

            Catch ex As Exception
                ' A failed write also clears ListOfString and the csv rows, so the lines held in
                ' memory are lost with it.
                ResetToDefaultVaule()
                Result.ReturnBol = False
                Result.Ex = ex
            End Try
        End Sub

        ''' <summary>
        ''' Generate a List of StringLine, every List item is an csv file line
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="23.06.2011">  </date>
        ''' <change>  </change>
        ''' <date value="29.02.2012">   </date>
        ''' <change>  Rename from csv_Lines() to csv_Obj() </change>
        ''' History End
        ''' </history>
        Property csv_Obj() As csv_cls
            Get
                ' Rows are built lazily from ListOfString with csv_SplitChar only while none
                ' exist. Once built, they are not rebuilt when lines are added; only
                ' ResetToDefaultVaule clears them. An empty ListOfString builds nothing, so the
                ' check runs again on every read.
                If csv_Obj_lp.csvLines.Count = 0 Then
                    csv_Obj_Gen(csv_SplitChar)
                End If
                Return csv_Obj_lp
            End Get
            Set(ByVal value As csv_cls)
                csv_Obj_lp = value
            End Set
        End Property

        Sub csvLine_ObjAdd(ByVal csvLine_Obj_p As csv_cls.csvLine_cls)
            ' The row is always joined with ';' and a trailing ';', whatever csv_SplitChar is set
            ' to.
            Me.ListOfString.Add(csvLine_Obj_p.csvRowCellsAsString)
        End Sub

        Private csv_Obj_lp As New csv_cls

        Property csv_SplitChar As Char = ";"c
        ''' <summary>
        ''' Fill all lines on csvLine() from default SplitChar or SplitChar_p
        ''' </summary>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="23.06.2011">  </date>
        ''' <change>  </change>
        ''' History End
        ''' </history>
        Sub csv_Obj_Gen(Optional ByVal SplitChar_p As Char = ";"c)
            ' Rows are appended to the existing ones and never cleared here, so calling this twice
            ' without a reset doubles every row. The char is stored so later lazy builds use the
            ' same one.
            csv_SplitChar = SplitChar_p
            For Each l As String In ListOfString
                csv_Obj_lp.AddNewLine(l, SplitChar_p)
            Next
        End Sub

        ''' <summary>
        ''' Line list to string
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' <history>
        ''' <date value="21.03.2010">  </date>
        ''' <change>  </change>
        ''' History End
        ''' </history>
        Overrides Function ToString() As String
            ' Returns the joined, trailing-trimmed text of all lines.
            Return ListOfString_TextString
        End Function

    End Class

    ''' <summary>
    ''' Generate one line like "Data1:Data2:"<br/>
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="23.06.2011">  </date>
    ''' <change>  </change>
    ''' <date value="02.02.2012">   </date>
    ''' <change>  remove leading and ending space in CSV, result + SplitChar to result </change>
    ''' <date value="06.02.2016">   </date>
    ''' <change> add quote in csv_lineToString if contain of some special char </change>
    ''' History End
    ''' </history>
    Public Class csv_cls
        Sub New()
            Clear()
        End Sub

        Sub Clear()
            csvLines.Clear()
        End Sub


        Property csvLines As New List(Of csvLine_cls)

        Public Sub AddNewLine(ByVal NewString_p As String, Optional ByVal SplitChar As Char = ";"c)
            Dim c As New csvLine_cls
            ' This is a plain split with no quote handling. "a;b;" gives three cells "a", "b" and
            ' "". An empty string gives one empty cell.
            For Each line As String In NewString_p.Split(SplitChar)
                c.csvRowCell.Add(line)
            Next
            csvLines.Add(c)
        End Sub

        Public Class csvLine_cls
            Sub New()
                csvRowCell.Clear()
            End Sub
            Property csvRowCell As New List(Of String)
            Public Function csvRowCellsAsString() As String
                Dim res As String = ""
                For Each cell As String In csvRowCell
                    ' Every cell is followed by ';', so {"a", "b"} gives "a;b;". Splitting that
                    ' again yields an extra empty last cell.
                    res &= cell & ";"
                Next
                Return res
            End Function
        End Class

    End Class

    ''' <summary>
    ''' DateTimeFormat2_enum list<br/>
    ''' sample with 02.02.2012: DDMMYYHMS => 02.02.12 14:05:00(no spaces in result)
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="02.02.2012">   </date>
    ''' <change>   </change>
    ''' <date value="22.06.2012">   </date>
    ''' <change> ' add answer to Date format as string</change>
    ''' History End
    ''' </history>
    Public Enum DateTimeFormat2_enum
        ''' <summary>
        ''' Format:dd.MM.yy<br/>
        ''' sample:02.02.16
        ''' </summary>
        ''' <remarks></remarks>
        DDMMYY = 1
        ''' <summary>
        ''' Format: dd.MM.yy HH<br/>
        ''' sample:02.02.16 15
        ''' </summary>
        ''' <remarks></remarks>
        DDMMYYH = 2
        ''' <summary>
        ''' Format:dd.MM.yy HH:mm<br/>
        ''' sample:02.02.16 15:20
        ''' </summary>
        ''' <remarks></remarks>
        DDMMYYHM = 4
        ''' <summary>
        ''' Format:dd.MM.yy HH:mm:ss<br/>
        ''' sample:02.02.16 15:20:30
        ''' </summary>
        ''' <remarks></remarks>
        DDMMYYHMS = 8
        ''' <summary>
        ''' Format:dd.MM.yy HH:mm:ss.fff tt<br/>
        ''' sample:02.02.16 15:20:30.025 PM
        ''' </summary>
        ''' <remarks></remarks>
        DDMMYYHMSMS = 16
    End Enum


    ''' <summary>
    ''' DateTimeFormat_enum list<br/>
    ''' sample with 02.02.2012: YYMMDDH => 030202(no - between )
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history>
    ''' <date value="02.02.2012">   </date>
    ''' <change>   </change>
    ''' <date value="20.06.2012">   </date>
    ''' <change> add YYMMDDHMS format</change>
    ''' History End
    ''' </history>
    Public Enum DateTimeFormat_enum
        ''' <summary>
        ''' Format:yymmdd Number format<br/>
        ''' sample:140202
        ''' </summary>
        ''' <remarks></remarks>
        Format_YYMMDD = 1
        ''' <summary>
        ''' Format:yymmddh Number format<br/>
        ''' sample:1402021 (14:00 or 13:00 or 15:00..)
        ''' </summary>
        ''' <remarks></remarks>
        Format_YYMMDDH = 2
        ''' <summary>
        ''' Format:yymmddHM Number format without : or other char<br/>
        ''' sample:14020214 (14:00 or 14:15 or 14:30..)
        ''' </summary>
        ''' <remarks></remarks>
        Format_YYMMDDHM = 4
        ''' <summary>
        ''' Format:yymmddHMS Number format without char<br/>
        ''' sample:140202145000 (14:50:00.000....)
        ''' </summary>
        ''' <remarks></remarks>
        Format_YYMMDDHMS = 8
        ''' <summary>
        ''' Format: YYYY-MM-DD_HH-mm-ss with '-' instead of ':' and '_' insert<br/>
        ''' sample: 2015-10-10_09-05-06	 
        ''' </summary>
        ''' <remarks></remarks>
        Format_YYYY_MM_DD_H_M_S = 16
    End Enum

End Module
End Namespace
