Imports System.IO
Imports System.Threading
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring

    ''' <summary>
    ''' provides therad functionality and detect newly created or deleted monitored Files
    ''' inheritors have to implement the monitoring of the abort condition.
    ''' </summary>
    Public MustInherit Class FileAbortConditionMonitorBase
        Implements IAbortConditionMonitor

        Protected Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger()

        Private directoryWithFilesToBeMonitored_lp As DirectoryInfo
        Private filemaskForFilesToBeMonitored_lp As String
        Private filesToIgnore_lp As New List(Of String)
        Private filesToMonitor_lp As New List(Of String)

        Private monitoringThread As Thread = Nothing
        Private StopMonitoringRequested As Boolean = False

        Sub New(ByVal directoryWithFilesToBeMonitored As DirectoryInfo, ByVal filemaskForFilesToBeMonitored As String, ByVal includeExistingFiles As Boolean)
            directoryWithFilesToBeMonitored_lp = directoryWithFilesToBeMonitored
            filemaskForFilesToBeMonitored_lp = filemaskForFilesToBeMonitored

            If Not includeExistingFiles Then
                ' The ignore list is a snapshot of full paths taken at construction, not at start.
                ' A file created between construction and StartMonitoringAsync is monitored. A
                ' path in this list is skipped for the monitor's whole lifetime, even if it is
                ' later rewritten.
                filesToIgnore_lp = GetCurrentExistingFiles()
                For Each existingFile In filesToIgnore_lp
                    log.Debug("ignoring previously existing file {0}", existingFile)
                Next
            End If
        End Sub

        Protected MustOverride Overloads Function GetFriendlyName() As String
        Protected MustOverride Overloads Function GetParamsString() As String

        ''' <summary>
        ''' Will be called once every few seconds when the monitoringTask is running each time
        ''' all files within a specific folder and within a given filemask are compared
        ''' to the files being monitored (and ignored unless a newer version of the file is found)
        ''' and a final condition will be called to check if the final abort condition is triggered
        ''' Files being deleted during monitoring are also removed from this folder, and if they are
        ''' no longer in the currentlyExistingFiles list, there presence will not trigger the 
        ''' final condition check
        ''' </summary>
        Protected MustOverride Overloads Function GetCurrentMonitorAbortConditionState() As Boolean

        ''' <summary>
        ''' Returns the list of all files currently being monitored.
        ''' This base class takes care of the monitoring, the filesToMonitorList and the filedeletion
        ''' so the implementor only has to deal with checking for a condition within the filesToMonitorList
        ''' </summary>
        Protected ReadOnly Property FilesToMonitorCollection() As ICollection(Of String)
            Get
                ' Returns the live list, not a copy. It is changed only on the monitoring thread,
                ' just before each condition check, under a lock on the list. Other threads copy
                ' it under the same lock.
                Return filesToMonitor_lp
            End Get
        End Property


        Public Event ProcessMonitoringStarted(ByVal sender As Object, ByVal e As ProcessMonitoringStartedEventArgs) Implements IAbortConditionMonitor.ProcessMonitoringStarted

        Public Event AbortConditionMonitorTriggered(ByVal sender As Object, ByVal e As AbortConditionMonitorTriggeredEventArgs) Implements IAbortConditionMonitor.AbortConditionMonitorTriggered

        ''' <summary>
        ''' Starts monitoring on a new thread, no more then once per thread
        ''' </summary>
        Public Sub StartMonitoringAsync() Implements IAbortConditionMonitor.StartMonitoringAsync
            ' Only one thread per instance at a time. A second call while a thread exists only
            ' logs a warning. The stop flag is reset, so a stopped monitor can be started again.
            If monitoringThread Is Nothing Then
                log.Debug("starting monitoring thread now")
                StopMonitoringRequested = False
                monitoringThread = New Thread(AddressOf StartMonitoring)
                monitoringThread.Start()
            Else
                log.Warn("cannot start Monitoring, the thread exists")
            End If
        End Sub

        Public Sub StopMonitoring() Implements IAbortConditionMonitor.StopMonitoring
            If monitoringThread IsNot Nothing Then
                log.Debug("stopping monitoring thread...")
                StopMonitoringRequested = True
                ' Join blocks until the loop notices the flag, which takes at most about 10 ms
                ' plus one scan and check. This must not be called on the monitoring thread
                ' itself, for example from an AbortConditionMonitorTriggered handler, because Join
                ' would then wait on its own thread.
                monitoringThread.Join()
                monitoringThread = Nothing
                log.Info("monitoring thread stopped!")

            Else
                log.Warn("cannot stop monitoring, no thread exists")
            End If
        End Sub

        ''' <summary>
        ''' The main thread execution will check about once every second for files
        ''' that match the filemask and directory and then check the abort condition.
        ''' The monitoring loop ends when the StopMonitoringRequested flag is set
        ''' or the abort condition is triggered.
        ''' </summary>
        Private Sub StartMonitoring()
            Dim currentlyExistingFiles As List(Of String) = GetCurrentExistingFiles()

            ' IsRunning is set on the worker thread, so it can still be False right after
            ' StartMonitoringAsync returns.
            isRunning_lp = True
            RaiseEvent ProcessMonitoringStarted(Me, New ProcessMonitoringStartedEventArgs)

            While StopMonitoringRequested = False
                ' Each pass first drops vanished files, then appends new ones. The removal loop
                ' walks a copy because the list is changed inside it.
                currentlyExistingFiles = GetCurrentExistingFiles()

                SyncLock filesToMonitor_lp
                    'remove no longer existing files
                    For Each fileToMonitor_DPNE_L In New List(Of String)(filesToMonitor_lp)
                        If currentlyExistingFiles.Contains(fileToMonitor_DPNE_L) = False Then
                            log.Info("Removing no longer existing file [{0}] from content check.", fileToMonitor_DPNE_L)
                            filesToMonitor_lp.Remove(fileToMonitor_DPNE_L)
                        End If
                    Next
                    'add new existing files
                    For Each existingFile_DPNE_L In currentlyExistingFiles
                        If filesToMonitor_lp.Contains(existingFile_DPNE_L) = False Then
                            log.Info("Including file [{0}] to content check.", existingFile_DPNE_L)
                            filesToMonitor_lp.Add(existingFile_DPNE_L)
                        End If
                    Next
                End SyncLock

                ' The event is raised before abortConditionTriggered_lp is set. A handler that
                ' reads AbortConditionTriggered during the event still sees False. After a trigger
                ' the loop ends, the thread finishes and IsRunning goes back to False.
                If GetCurrentMonitorAbortConditionState() Then
                    RaiseEvent AbortConditionMonitorTriggered(Me, New AbortConditionMonitorTriggeredEventArgs(True, GetFriendlyName, GetParamsString))
                    abortConditionTriggered_lp = True
                    Exit While
                End If
                ' 100 × 10 ms gives about one scan per second while still checking the stop flag
                ' every 10 ms.
                For i = 1 To 100
                    If StopMonitoringRequested = True Then Exit While
                    Thread.Sleep(10)
                Next
            End While

            isRunning_lp = False
        End Sub


        ''' <summary>
        ''' Paths are full names, and they must match the ignore list exactly. The directory must
        ''' exist, because GetFiles throws otherwise.
        ''' </summary>
        Private Function GetCurrentExistingFiles() As List(Of String)
            Dim returnValue As New List(Of String)
            log.Trace("Searching all files within [{0}] matching filemask [{1}].", directoryWithFilesToBeMonitored_lp.FullName, filemaskForFilesToBeMonitored_lp)
            For Each existingFile In directoryWithFilesToBeMonitored_lp.GetFiles(filemaskForFilesToBeMonitored_lp)
                If filesToIgnore_lp.Contains(existingFile.FullName) = False Then
                    log.Trace("Adding currently existing file [{0}] to monitoring files for filemask [{1}].", existingFile.FullName, filemaskForFilesToBeMonitored_lp)
                    returnValue.Add(existingFile.FullName)
                Else
                    log.Trace("Skipping currently existing file [{0}] for filemask [{1}] because it is contained within the ignore list.", existingFile.FullName, filemaskForFilesToBeMonitored_lp)
                End If
            Next
            Return returnValue
        End Function

        Private isRunning_lp As Boolean
        Public ReadOnly Property IsRunning() As Boolean Implements IAbortConditionMonitor.IsRunning
            Get
                Return isRunning_lp
            End Get
        End Property

        Private abortConditionTriggered_lp As Boolean = False
        Public ReadOnly Property AbortConditionTriggered() As Boolean Implements IAbortConditionMonitor.AbortConditionTriggered
            Get
                Return abortConditionTriggered_lp
            End Get
        End Property

        Public MustOverride ReadOnly Property AbortReason() As String Implements IAbortConditionMonitor.AbortReason

        Public Overridable Function GetMonitorConditionsInfo() As System.Collections.Generic.List(Of String) Implements IAbortConditionMonitor.GetMonitorConditionsInfo
            Dim returnValue As New List(Of String)
            returnValue.Add(String.Format("            directory: {0}", directoryWithFilesToBeMonitored_lp.FullName))
            returnValue.Add(String.Format("             filemask: {0}", filemaskForFilesToBeMonitored_lp))
            Dim filesToMonitor As List(Of String)
            SyncLock filesToMonitor_lp
                filesToMonitor = New List(Of String)(FilesToMonitorCollection)
            End SyncLock
            If filesToMonitor.Count > 0 Then
                For Each fileToMonitor In filesToMonitor
                    returnValue.Add(String.Format("      monitoring file: {0}", Path.GetFileName(fileToMonitor)))
                Next
            Else
                returnValue.Add(String.Format("      monitoring file: none"))
            End If
            Return returnValue

        End Function

        ''' <summary>
        ''' If monitoring was never started, this only logs a warning.
        ''' </summary>
        Public Sub Dispose() Implements IAbortConditionMonitor.Dispose
            StopMonitoring()
        End Sub

    End Class

End Namespace
