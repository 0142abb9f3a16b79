Imports System.IO
Imports System.Text.RegularExpressions

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring

    ''' <summary>
    ''' Trigger if a newly created (or newly added if includeExistingFiles is set to True) file is detected
    ''' that matches a given filemask and contains one of the strings given within the  
    ''' contentToSearchFor parameter 
    ''' </summary>
    Public Class FileContentAbortConditionMonitor
        Inherits FileAbortConditionMonitorBase


        Private Class FileContent
            Public content As New Text.StringBuilder
            Public nextReadPosition As Long = 0
            Public lastFileWriteTime As DateTime = DateTime.MinValue
            Public lastFileLength As Long 'set when a monitored file reports a changed file length

            Public Overrides Function ToString() As String
                Return content.ToString()
            End Function

        End Class
        Private fileContentDictionary As New Dictionary(Of String, FileContent)

        Sub New(ByVal directoryWithFilesToBeMonitored As DirectoryInfo, ByVal filemaskForFilesToBeMonitored As String, ByVal includeExistingFiles As Boolean, ByVal contentToSearchFor As IEnumerable(Of String))
            MyBase.New(directoryWithFilesToBeMonitored, filemaskForFilesToBeMonitored, includeExistingFiles)
            Me.contentToSearchFor = contentToSearchFor
            ' contentToSearchFor is enumerated here and again on every check, so it must be
            ' re-enumerable. The longest entry sizes the cache trim.
            For Each c In contentToSearchFor
                If c.Length > maxSearchStringLength Then maxSearchStringLength = c.Length
            Next
        End Sub

        ''' <summary>
        ''' Specify the name and other information for this specific
        ''' type of monitor
        ''' </summary>
        Protected Overrides Function GetFriendlyName() As String
            Return "FileContent"
        End Function
        ''' <summary>
        ''' returns a string containing the params specified
        ''' </summary>
        Protected Overrides Function GetParamsString() As String
            Return "matching file contains abort rule string"
        End Function
        Private contentToSearchFor As IEnumerable(Of String)
        Private maxSearchStringLength As Integer

        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            If FilesToMonitorCollection.Count = 0 Then
                log.Trace("No file to monitor found, ignoring trigger")
                Return False
            End If
            For Each monitoredFile_DPNE_L In FilesToMonitorCollection
                Dim foundSearchString = FileContains(monitoredFile_DPNE_L, contentToSearchFor)
                ' FileContains returns String.Empty for both no match and a read failure, so a
                ' failure never triggers. The first file with a match wins and sets the reason.
                If foundSearchString <> String.Empty Then
                    abortReason_lp = String.Format("file {0} contains the string ""{1}""", monitoredFile_DPNE_L, foundSearchString)
                    log.Debug(abortReason_lp)
                    Return True
                End If
            Next
            log.Debug("no monitored file contains any of the abort rule strings")
            Return False
        End Function

        ''' <summary>
        ''' reads the given file for all modifications and checks the current content
        ''' with all strings within the given seachList. If one of the search strings
        ''' is found, it will be returned.
        ''' </summary>
        Private Function FileContains(ByVal file_DPNE_p As String, ByVal contentToSearchFor_p As IEnumerable(Of String)) As String
            ' A Static local in an instance method is per instance, so this counts consecutive
            ' failed calls across all of this monitor's files, not per file.
            Static exceptionCounter As Integer
            Try
                'get (and create) the matching session content for this file 
                If fileContentDictionary.ContainsKey(file_DPNE_p) = False Then fileContentDictionary.Add(file_DPNE_p, New FileContent())
                Dim fileContent = fileContentDictionary(file_DPNE_p)

                'check if the file has changed, if not no need 
                'to waste system resources to redetect the lost search match
                Dim fi = New System.IO.FileInfo(file_DPNE_p)
                ' An unchanged write time and length mean the cached text was already searched
                ' without a match, so the file is not opened.
                If fi.LastWriteTimeUtc = fileContent.lastFileWriteTime And fi.Length = fileContent.lastFileLength Then
                    Return String.Empty
                End If
                'reset the next read position and the cached text if the file was overwritten
                If fi.Length < fileContent.lastFileLength Then
                    fileContent.nextReadPosition = 0
                    fileContent.content.Length = 0
                End If
                'store file change info for next check comparison
                fileContent.lastFileLength = fi.Length
                ' Above, a file shorter than last seen is read again from offset 0, and only its
                ' new text is searched.
                fileContent.lastFileWriteTime = fi.LastWriteTimeUtc

                'cache only 1 MB + ten times the longest search string to prevent memoryLeak
                Dim keepFileContentSizeInBytes As Integer = (1024 * 1024) + (maxSearchStringLength * 10)
                ' Trimming starts only at twice the keep size, then cuts back to the last
                ' keep-size characters. With a longest search string of 20, keep is 1,048,576 +
                ' 200 = 1,048,776, so trimming starts above 2,097,552 characters. The counts are
                ' characters, not bytes.
                If fileContent.content.Length > keepFileContentSizeInBytes * 2 Then
                    Dim charsToRemove = fileContent.content.Length - keepFileContentSizeInBytes
                    log.Trace("Removing first {0} characters from fileContent {1} which has a length of {2}.", charsToRemove, file_DPNE_p, fileContent.content.Length)
                    fileContent.content.Remove(0, charsToRemove)
                End If

                'Open the file to read new content if a change was detected
                Using fs = System.IO.File.Open(file_DPNE_p, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    If fs.CanSeek Then
                        log.Trace("Seeking to position {0} of file [{1}] to read new content.", fileContent.nextReadPosition, file_DPNE_p)
                        fs.Seek(fileContent.nextReadPosition, SeekOrigin.Begin)
                    Else
                        log.Warn("Cannot use Seek to read new content of file [{0}], this could impact performance because the file will be read completely for each check.", file_DPNE_p)
                        ' Without seeking, the whole file is read on every check, so the cache is
                        ' cleared first to avoid duplicating text.
                        fileContent.content.Length = 0 'ensure content is emptied before full read
                    End If
                    Using sr As TextReader = New StreamReader(fs)
                        fileContent.content.Append(sr.ReadToEnd())
                        ' The position must be read here, before disposing the reader also closes
                        ' the stream. It is the byte offset where the next read starts.
                        fileContent.nextReadPosition = fs.Position
                    End Using
                End Using

                'Search for markers
                Dim currentContent = fileContent.ToString()
                ' This logs the whole cached text, up to about 2 MB, at Info level on every
                ' changed check. CR and LF are replaced so it stays on one log line.
                log.Info("File Content of {0}:", file_DPNE_p)
                log.Info(currentContent.Replace(vbCr, "CR").Replace(vbLf, "LF"))


                ' Search strings are tried in enumeration order, and the first one found is
                ' returned.
                For Each contentSearchString In contentToSearchFor_p
                    If currentContent.Contains(contentSearchString) Then
                        exceptionCounter = 0 'reset rowCounter
                        Return contentSearchString
                    End If
                Next
                exceptionCounter = 0 'reset rowCounter

            Catch ex As Exception
                exceptionCounter += 1
                ' The first 10 consecutive failures are logged at debug level. From the 11th on,
                ' each failure is logged as a warning until a successful check resets the count.
                If exceptionCounter > 10 Then
                    'log a warning once more than 10 checks failed in a row
                    log.WarnException(String.Format("{0}.FileContains: {1} (this is the {2}. occurence in row)", Me.GetType().Name(), ex.Message(), exceptionCounter), ex)
                Else
                    'log detailed error as debug exception
                    log.DebugException(String.Format("{0}.FileContains: {1}", Me.GetType().Name(), ex.Message()), ex)
                End If
            End Try
            Return String.Empty
        End Function
        ''' <summary>
        ''' The text stays "no abort triggered" until a match sets it.
        ''' </summary>
        Dim abortReason_lp As String = "no abort triggered"
        Public Overrides ReadOnly Property AbortReason() As String
            Get
                Return abortReason_lp
            End Get
        End Property

        Public Overrides Function GetMonitorConditionsInfo() As System.Collections.Generic.List(Of String)
            Dim returnValue As New List(Of String)
            returnValue.Add(String.Format(" - File Content      : no file has to contain any of the given strings"))
            For Each contentToSearch In contentToSearchFor
                returnValue.Add(String.Format("               string: {0}", contentToSearch))
            Next
            returnValue.AddRange(MyBase.GetMonitorConditionsInfo)
            Return returnValue

        End Function
    End Class


End Namespace
