' Tails a text file and reports text appended to it through FileMonitoringEvent, along with status
' changes and errors. StartMonitoring resolves a wildcard path to a matching file. If no file
' exists yet, it watches the directory until a matching file is created and then starts over on
' that file. Otherwise it attaches a FileSystemWatcher and an optional repeating timer. Both of
' these call TailFileChanges, which locks, reads from LastReadPosition to the end of the file and
' splits the new text into lines. A delete, a rename or a watcher error ends monitoring through
' StopMonitoring, which Dispose also calls.
Imports System.Threading
Imports System.Timers
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring

  Public Class FileMonitor
    Implements IFileMonitor

#Region "fields and properties"

    Protected Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger()

    Private _File_DPNE As String
    ''' <summary>
    ''' Holds the full path being monitored. A wildcard pattern here is replaced by a concrete path
    ''' once a matching file is found or created.
    ''' </summary>
    Private Property File_DPNE() As String
      Get
        Return _File_DPNE
      End Get
      Set(ByVal value As String)
        _File_DPNE = value
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Byte offset up to which the file has already been reported. Every tail reads from here and
    ''' advances it by the bytes read.
    ''' </summary>
    Private LastReadPosition As Long

#Region "Implementation of IFileMonitor"
    Public Sub New(ByVal fileDPNE_p As String)
      Me.File_DPNE = fileDPNE_p
    End Sub
    Public Sub StartMonitoring(Optional ByVal tailFromBeginning As Boolean = False,
                               Optional ByVal tailForceSeconds As Integer = 5) Implements IFileMonitor.StartMonitoring
      If String.IsNullOrEmpty(Me.File_DPNE) Then
        Dim e As New FileMonitoringEventArgs(Me.File_DPNE, "Cannot monitor file, FilePath property is null or empty.")
        RaiseEvent FileMonitoringEvent(Me, e)
        Return
      End If

      ' The pattern becomes the first file Directory.GetFiles returns, which may lie in a
      ' subdirectory. If nothing matches, the wildcard path stays and the code falls through to
      ' WaitForFile.
      If ContainsWildcards(Me.File_DPNE) AndAlso WildcardFileExists(Me.File_DPNE) Then
        Me.File_DPNE = GetFirstMatchingFile(Me.File_DPNE)
      End If

      If Not System.IO.File.Exists(Me.File_DPNE) Then
        WaitForFile()
        Return
      End If

      Dim fileInfo As New System.IO.FileInfo(Me.File_DPNE)

      If tailFromBeginning Then
        TailFileChanges()
      Else
        ' Only text written after monitoring starts is reported. The existing content is skipped
        ' by placing the read position at the current end.
        LastReadPosition = fileInfo.Length
      End If

      ' The filter is the exact file name, so only events for this one file reach the handlers.
      FileWatcher = New IO.FileSystemWatcher(fileInfo.DirectoryName, fileInfo.Name)
      AddHandler FileWatcher.Changed, AddressOf FileChangedHandler
      AddHandler FileWatcher.Deleted, AddressOf FileDeletedHandler
      AddHandler FileWatcher.Renamed, AddressOf FileRenamedHandler
      AddHandler FileWatcher.Error, AddressOf FileErrorHandler
      FileWatcher.EnableRaisingEvents = True

      If tailForceSeconds > 0 Then
        ' The interval is in milliseconds, so the default of 5 gives 5000 ms. The timer forces
        ' periodic tails in case no Changed event arrives for a write.
        ForceTailTimer = New Timers.Timer(tailForceSeconds * 1000)
        AddHandler ForceTailTimer.Elapsed, AddressOf ForceTailTimerElapsedHandler
        ForceTailTimer.AutoReset = True
        ForceTailTimer.Start()
      End If

      RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, FileMonitoringEventKind.MonitoringStarted))
    End Sub

    Private Sub WaitForFile()
      Dim dirName As String = IO.Path.GetDirectoryName(Me.File_DPNE)
      ' There is no filter, so every creation in the directory is raised. FileCreatedHandler
      ' decides which one counts.
      Me.FileWaitWatcher = New System.IO.FileSystemWatcher(dirName)
      AddHandler FileWaitWatcher.Created, AddressOf FileCreatedHandler
      AddHandler FileWaitWatcher.Error, AddressOf FileErrorHandler
      FileWaitWatcher.EnableRaisingEvents = True
      RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, FileMonitoringEventKind.WaitingForFile))
    End Sub
    Private Sub FileCreatedHandler(sender As Object, e As IO.FileSystemEventArgs)
      Dim fileName As String = IO.Path.GetFileName(Me.File_DPNE)

      Dim eventFileNameMatches As Boolean

      If ContainsWildcards(fileName) Then
        ' The VB Like operator applies the pattern, so for example "app*.log" matches "app1.log".
        eventFileNameMatches = e.Name Like fileName
      Else
        eventFileNameMatches = (e.Name = fileName)
      End If

      If eventFileNameMatches Then
        ' The watched path switches to the file that actually appeared, which resolves any
        ' wildcard.
        Me.File_DPNE = e.FullPath
        ' The wait watcher is torn down before restarting so that its Created events stop and
        ' StopMonitoring finds no leftover wait state.
        FileWaitWatcher.EnableRaisingEvents = False
        RemoveHandler FileWaitWatcher.Error, AddressOf FileErrorHandler
        RemoveHandler FileWaitWatcher.Created, AddressOf FileCreatedHandler
        FileWaitWatcher.Dispose()
        FileWaitWatcher = Nothing
        ' The new file is read from its beginning, with a fixed 5-second forced-tail interval.
        StartMonitoring(True, 5)
      End If
    End Sub

    ''' <summary>
    ''' Each part is released only if present and the field is then set to Nothing, so repeated
    ''' calls do nothing further. Each stop event is raised only when its watcher existed.
    ''' </summary>
    Public Sub StopMonitoring() Implements IFileMonitor.StopMonitoring
      If Not Me.FileWaitWatcher Is Nothing Then
        FileWaitWatcher.EnableRaisingEvents = False
        RemoveHandler FileWaitWatcher.Created, AddressOf FileCreatedHandler
        FileWaitWatcher.Dispose()
        FileWaitWatcher = Nothing
        RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, FileMonitoringEventKind.WaitingForFileCanceled))
      End If

      If Not Me.FileWatcher Is Nothing Then
        FileWatcher.EnableRaisingEvents = False
        RemoveHandler FileWatcher.Changed, AddressOf FileChangedHandler
        RemoveHandler FileWatcher.Deleted, AddressOf FileDeletedHandler
        RemoveHandler FileWatcher.Renamed, AddressOf FileRenamedHandler
        RemoveHandler FileWatcher.Error, AddressOf FileErrorHandler
        FileWatcher.Dispose()
        FileWatcher = Nothing
        RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, FileMonitoringEventKind.MonitoringStopped))
      End If

      If Not Me.ForceTailTimer Is Nothing Then
        ForceTailTimer.Enabled = False
        RemoveHandler ForceTailTimer.Elapsed, AddressOf ForceTailTimerElapsedHandler
        ForceTailTimer.Dispose()
        ForceTailTimer = Nothing
      End If
    End Sub

    Private Function ContainsWildcards(path As String) As Boolean
      Return path.Contains("*") Or path.Contains("?")
    End Function

    Private Function GetFirstMatchingFile(File_DPNE_p As String) As String
      Dim dirName As String = IO.Path.GetDirectoryName(File_DPNE_p)
      Dim fileName As String = IO.Path.GetFileName(File_DPNE_p)

      Try
        If IO.Directory.Exists(dirName) Then
          ' The search is recursive. Any exception, for example a denied subdirectory, is
          ' swallowed and the function returns Nothing.
          Dim fileNames As String() = IO.Directory.GetFiles(dirName, fileName, IO.SearchOption.AllDirectories)
          If fileNames.Length > 0 Then Return fileNames(0)
        End If
      Catch ex As Exception
      End Try

      Return Nothing
    End Function

    Private Function WildcardFileExists(path As String) As Boolean
      ' This runs the full directory search, and StartMonitoring then runs it a second time to
      ' take the result.
      Return (Not String.IsNullOrEmpty(GetFirstMatchingFile(path)))
    End Function

    ''' <summary>
    ''' Grundsätzlich wird die Datei-Monitoring-Routine die howto-Dokumentation verwenden: http://support.microsoft.com/kb/922429
    ''' </summary>
    Private Sub TailFileChanges()
      'prevents simultaneous access
      Static locker As New Object
      ' Timer ticks and watcher events arrive on different threads. The lock keeps two reads from
      ' using and advancing LastReadPosition at the same time. A Static local in an instance
      ' method gives each monitor its own lock object.
      SyncLock locker
        TailFileChangesImplementation()
      End SyncLock
    End Sub
    Private Sub TailFileChangesImplementation()
      Dim contents As New System.Text.StringBuilder
      Try

        ' FileShare.ReadWrite lets the writing process keep the file open while it is being read.
        Using file As System.IO.FileStream = System.IO.File.Open(Me.File_DPNE, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
          ' A file shorter than LastReadPosition was truncated or rotated: it is read again from the
          ' start. Otherwise nothing is read unless the file has grown past LastReadPosition.
          If file.Length < LastReadPosition Then LastReadPosition = 0
          If file.Length <= LastReadPosition Then Return  'this happens if new file starts with 0 bytes and then is filled partially. But the event is still fired...

          ' Detecting the encoding consumes the first four bytes of the stream, which is why the
          ' Seek below is required before reading.
          Dim encoding As System.Text.Encoding = DetectFileEncoding(file)
          Dim bytesRead As Integer
          ' A VB array bound is the upper index, so this buffer holds 10240 bytes.
          Dim bytes(10240 - 1) As Byte

          file.Seek(LastReadPosition, System.IO.SeekOrigin.Begin)

          ' Reading stops at the first chunk that is not full. For example, 25000 new bytes are
          ' read as 10240, 10240 and then 4520.
          Do
            bytesRead = file.Read(bytes, 0, bytes.Length)
            LastReadPosition += bytesRead
            contents.Append(encoding.GetString(bytes, 0, bytesRead))
          Loop While (bytesRead = bytes.Length)
        End Using

        ' CRLF must be collapsed before lone CRs are converted. In the reverse order, each CRLF
        ' would become two LFs and add an empty line.
        contents.Replace(vbCrLf, vbLf)
        contents.Replace(ControlChars.Cr, ControlChars.Lf)

        If contents.Length > 0 Then
          ' The trailing LF is dropped so that Split produces no empty last element. For example,
          ' "a" LF "b" LF gives {"a", "b"}.
          If contents.Chars(contents.Length - 1) = ControlChars.Lf Then contents.Length -= 1

          Dim lines As String() = contents.ToString().Split(ControlChars.Lf)
          RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, lines))
        End If

      Catch ioEx As IO.IOException
        ' Read failures are reported as event messages and not thrown, so the timer and watcher
        ' continue to call this method.
        RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, "An IO Exception occoured: " & ioEx.Message))

      Catch ex As Exception
        RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, "An error occoured: " & ex.Message))
      End Try
    End Sub
    ''' <summary>
    ''' The first bytes are compared against byte-order marks. The four-byte UTF-32 little-endian
    ''' check must come before the UTF-16 little-endian check, because both begin FF FE.
    ''' </summary>
    Private Function DetectFileEncoding(ByVal fs As System.IO.FileStream) As System.Text.Encoding
      Dim bom(3) As Byte
      fs.Read(bom, 0, 4)

      If bom(0) = &H2B AndAlso bom(1) = &H2F AndAlso bom(2) = &H76 Then Return System.Text.Encoding.UTF7
      If bom(0) = &HEF AndAlso bom(1) = &HBB AndAlso bom(2) = &HBF Then Return System.Text.Encoding.UTF8
      If bom(0) = &HFF AndAlso bom(1) = &HFE AndAlso bom(2) = 0 AndAlso bom(3) = 0 Then Return System.Text.Encoding.UTF32
      If bom(0) = &HFF AndAlso bom(1) = &HFE Then Return System.Text.Encoding.Unicode
      If bom(0) = &HFE AndAlso bom(1) = &HFF Then Return System.Text.Encoding.BigEndianUnicode
      If bom(0) = 0 AndAlso bom(1) = 0 AndAlso bom(2) = &HFE AndAlso bom(3) = &HFF Then Return New System.Text.UTF32Encoding(True, True)

      ' Files without a recognised mark are decoded as ASCII.
      Return System.Text.Encoding.ASCII
    End Function

    Public Event FileMonitoringEvent(sender As Object, e As FileMonitoringEventArgs) Implements IFileMonitor.FileMonitoringEvent

    Private FileWatcher As IO.FileSystemWatcher
    Private FileWaitWatcher As IO.FileSystemWatcher
    Private ForceTailTimer As Timers.Timer

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, so this call can overlap with
    ''' FileChangedHandler. The lock in TailFileChanges serializes them.
    ''' </summary>
    Private Sub ForceTailTimerElapsedHandler(sender As Object, e As ElapsedEventArgs)
      TailFileChanges()
    End Sub

    ''' <summary>
    ''' Stopping and restarting the timer around the read resets its interval, so a forced tail
    ''' happens only after a full interval without Changed events.
    ''' </summary>
    Private Sub FileChangedHandler(sender As Object, e As IO.FileSystemEventArgs)
      If Not ForceTailTimer Is Nothing Then
        ForceTailTimer.Stop()
      End If

      TailFileChanges()

      If Not ForceTailTimer Is Nothing Then
        ForceTailTimer.Start()
      End If
    End Sub

    ''' <summary>
    ''' Deletion ends monitoring entirely. There is no return to waiting for the file to reappear.
    ''' </summary>
    Private Sub FileDeletedHandler(sender As Object, e As IO.FileSystemEventArgs)
      RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, "The file was deleted."))
      StopMonitoring()
    End Sub

    Private Sub FileRenamedHandler(sender As Object, e As IO.RenamedEventArgs)
      RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, "The file was renamed."))
      StopMonitoring()
    End Sub

    Private Sub FileErrorHandler(sender As Object, e As IO.ErrorEventArgs)
      Dim ex As Exception = e.GetException()
      ' Lost change notifications are harmless here because every tail reads everything past
      ' LastReadPosition, whichever event triggers it.
      If ex IsNot Nothing AndAlso ex.GetType() Is GetType(IO.InternalBufferOverflowException) Then
        log.Warn("Skipping InternalBufferOverflowException ({0}) because this is irrelevant for the file monitoring functionality.", ex.Message)
        Return
      End If

      Dim exMsg As String
      If ex IsNot Nothing Then
        exMsg = ex.Message
      Else
        exMsg = "No exception object available."
      End If

      ' Any other watcher error is reported and monitoring stops.
      RaiseEvent FileMonitoringEvent(Me, New FileMonitoringEventArgs(Me.File_DPNE, "An error occoured: " & exMsg))
      StopMonitoring()
    End Sub

#End Region

#Region "IDisposable implementation"

    'To detect redundant calls to IDisposable.Dispose
    Private disposedValue As Boolean

    ''' <summary>
    ''' IDisposable.Dispose implementation. See http://msdn.microsoft.com/en-us/library/b1yfkh5e.aspx
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' Resources are released only on an explicit Dispose. The flag is set even when disposing is
      ' False.
      If Not Me.disposedValue Then
        If disposing Then
          StopMonitoring()
        End If
      End If

      Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

  End Class

End Namespace
