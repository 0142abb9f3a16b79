' Watches CPU core usage of every thread in a process by keeping one
' SingleThreadCpuCoreUsageAbortConditionMonitor per thread id. A background thread started by
' StartMonitoringAsync runs about once a second: it removes and stops monitors whose threads have
' exited, then creates and starts monitors for new thread ids. Events from the child monitors are
' re-raised with the child as sender, and the trigger state and reason come from the first
' triggered child. StopMonitoring ends and joins that thread, and Dispose then disposes the
' remaining children.
Imports NLog
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public NotInheritable Class ThreadCpuCoreUsageAbortConditionMonitor
        Implements IAbortConditionMonitor

        Private Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger

        ''' <summary>
        ''' Both events are only re-raised from child monitors; this class never raises them on its
        ''' own behalf.
        ''' </summary>
        Public Event ProcessMonitoringStarted(ByVal sender As Object, ByVal e As ProcessMonitoringStartedEventArgs) Implements IAbortConditionMonitor.ProcessMonitoringStarted
        Public Event AbortConditionMonitorTriggered(ByVal sender As Object, ByVal e As AbortConditionMonitorTriggeredEventArgs) Implements IAbortConditionMonitor.AbortConditionMonitorTriggered

        Private processToMonitor As IProcessStateProvider
        ''' <summary>
        ''' Keyed by ProcessThread.Id, so each thread id has at most one monitor. Changed and read
        ''' only under SyncLock on the dictionary, because callers read it from other threads.
        ''' </summary>
        Private SingleThreadMonitors As New Dictionary(Of Integer, SingleThreadCpuCoreUsageAbortConditionMonitor)
        ''' <summary>
        ''' The threshold and both timespans are passed unchanged to every child monitor.
        ''' </summary>
        Private usagePercent_lp As Double
        Private maximumTimespan As TimeSpan
        Private averagingTimespan As TimeSpan

        ''' <summary>
        ''' Nothing until started and again after StopMonitoring; the start and stop methods use it
        ''' as their guard.
        ''' </summary>
        Private monitoringThread As Threading.Thread = Nothing
        ''' <summary>
        ''' Polled by the loop at the top of each pass and every 10 ms while it pauses.
        ''' </summary>
        Private stopMonitoringRequested_lp As Boolean = False
        Private isRunning_lp As Boolean = False

        Public Sub New(ByVal processToMonitor As IProcessStateProvider, ByVal usagePercent As Double, ByVal maximumTimespan As TimeSpan, ByVal averagingTimespan As TimeSpan)
            Me.processToMonitor = processToMonitor
            usagePercent_lp = usagePercent
            Me.maximumTimespan = maximumTimespan
            Me.averagingTimespan = averagingTimespan
        End Sub

        ''' <summary>
        ''' Only one monitoring thread can exist; a second call while one exists only logs a
        ''' warning.
        ''' </summary>
        Public Sub StartMonitoringAsync() Implements IAbortConditionMonitor.StartMonitoringAsync
            If monitoringThread Is Nothing Then
                log.Debug("starting monitoring thread now")
                monitoringThread = New Threading.Thread(New Threading.ThreadStart(AddressOf StartMonitorProcessThreads))
                monitoringThread.Start()
            Else
                log.Warn("cannot start Monitoring, the thread exists")
            End If
        End Sub

        ''' <summary>
        ''' Join blocks the caller until the current pass finishes and the pause notices the flag,
        ''' at most about 10 ms into the pause.
        ''' </summary>
        Public Sub StopMonitoring() Implements IAbortConditionMonitor.StopMonitoring
            If monitoringThread IsNot Nothing Then
                log.Debug("stopping monitoring thread...")
                StopMonitoringRequested = True
                monitoringThread.Join()
                monitoringThread = Nothing
                log.Info("monitoring thread stopped!")
            Else
                log.Warn("cannot stop monitoring, no thread exists")
            End If
        End Sub

        ''' <summary>
        ''' Setting it to True also ends the loop, but without the join and without clearing the
        ''' thread field, which only StopMonitoring does.
        ''' </summary>
        Public Property StopMonitoringRequested As Boolean
            Get
                Return stopMonitoringRequested_lp
            End Get
            Set(value As Boolean)
                stopMonitoringRequested_lp = value
            End Set
        End Property

        Private Sub StartMonitorProcessThreads()
            isRunning_lp = True
            Do While Not StopMonitoringRequested
                ' Exited monitors are collected first because the dictionary cannot be changed
                ' while its Values are enumerated.
                Dim monitorsToRemove As List(Of SingleThreadCpuCoreUsageAbortConditionMonitor) = New List(Of SingleThreadCpuCoreUsageAbortConditionMonitor)

                ' The lock is held for the whole pass, matching the locks in
                ' AbortConditionTriggered and AbortReason, so readers never see a half-updated
                ' dictionary.
                SyncLock SingleThreadMonitors
                    ' remove terminated threads
                    For Each singleThreadMonitor As SingleThreadCpuCoreUsageAbortConditionMonitor In SingleThreadMonitors.Values
                        If singleThreadMonitor.MonitoredThread.HasExited Then
                            log.Debug("the thread #{0} has exited, the corresponding monitor will be stopped", singleThreadMonitor.MonitoredThread.ThreadId)
                            monitorsToRemove.Add(singleThreadMonitor)
                        End If
                    Next
                    For Each singleThreadMonitor As SingleThreadCpuCoreUsageAbortConditionMonitor In monitorsToRemove
                        log.Debug("removing monitor for thread #{0}", singleThreadMonitor.MonitoredThread.ThreadId)
                        SingleThreadMonitors.Remove(singleThreadMonitor.MonitoredThread.ThreadId)
                        ' The removed child is stopped here but not disposed.
                        singleThreadMonitor.StopMonitoring()
                    Next

                    For Each processThread As ProcessThread In processToMonitor.GetProcessThreads()
                        ' ContainsKey keeps at most one monitor per thread id, so a thread already
                        ' watched is skipped.
                        If Not SingleThreadMonitors.ContainsKey(processThread.Id) Then

                            ' Each thread gets its own ProcessThreadStateProvider, and all of them
                            ' share processToMonitor, whose Run starts its sampling thread only
                            ' once.
                            Dim processThreadToMonitor As New ProcessThreadStateProvider()
                            processThreadToMonitor.Initialize(processThread, processToMonitor)
                            Dim singleThreadMonitor As New SingleThreadCpuCoreUsageAbortConditionMonitor(processToMonitor, processThreadToMonitor, usagePercent_lp, maximumTimespan, averagingTimespan)
                            SingleThreadMonitors.Add(processThread.Id, singleThreadMonitor)

                            singleThreadMonitor.StartMonitoringAsync()
                            AddHandler singleThreadMonitor.ProcessMonitoringStarted, AddressOf SingleThreadMonitorProcessMonitoringStarted
                            AddHandler singleThreadMonitor.AbortConditionMonitorTriggered, AddressOf SingleThreadMonitorAbortConditionMonitorTriggered
                        End If
                    Next
                End SyncLock

                ' 100 sleeps of 10 ms give a pause of about one second between passes, while the
                ' stop flag is checked every 10 ms.
                For i As Integer = 1 To 100
                    Threading.Thread.Sleep(10)
                    If StopMonitoringRequested Then Exit For
                Next
            Loop
            isRunning_lp = False
        End Sub

        Private Sub SingleThreadMonitorProcessMonitoringStarted(ByVal sender As Object, ByVal e As ProcessMonitoringStartedEventArgs)
            RaiseEvent ProcessMonitoringStarted(sender, e)
        End Sub

        Private Sub SingleThreadMonitorAbortConditionMonitorTriggered(ByVal sender As Object, ByVal e As AbortConditionMonitorTriggeredEventArgs)
            RaiseEvent AbortConditionMonitorTriggered(sender, e)
        End Sub

        Public ReadOnly Property IsRunning As Boolean Implements IAbortConditionMonitor.IsRunning
            Get
                Return isRunning_lp
            End Get
        End Property

        ''' <summary>
        ''' True as soon as any child has triggered; with no children it is False.
        ''' </summary>
        Public ReadOnly Property AbortConditionTriggered As Boolean Implements IAbortConditionMonitor.AbortConditionTriggered
            Get
                SyncLock SingleThreadMonitors
                    For Each singleThreadMonitor As SingleThreadCpuCoreUsageAbortConditionMonitor In SingleThreadMonitors.Values
                        If singleThreadMonitor.AbortConditionTriggered Then
                            Return True
                        End If
                    Next
                End SyncLock
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the reason of the first triggered child in dictionary enumeration order, or a
        ''' fixed text when none has triggered.
        ''' </summary>
        Public ReadOnly Property AbortReason As String Implements IAbortConditionMonitor.AbortReason
            Get
                SyncLock SingleThreadMonitors
                    For Each singleThreadMonitor As SingleThreadCpuCoreUsageAbortConditionMonitor In SingleThreadMonitors.Values
                        If singleThreadMonitor.AbortConditionTriggered Then
                            Return singleThreadMonitor.AbortReason
                        End If
                    Next
                End SyncLock
                Return "no abort reason set"
            End Get
        End Property

        Public Function GetMonitorConditionsInfo() As System.Collections.Generic.List(Of String) Implements IAbortConditionMonitor.GetMonitorConditionsInfo
            Dim text As List(Of String) = New List(Of String)
            ' One summary line built from the shared threshold and maximum timespan rather than
            ' from the children.
            text.Add(String.Format(" - Thread Core Usage.: is higher then {0}%  max. {1} Seconds", usagePercent_lp, maximumTimespan.TotalSeconds))
            Return text
        End Function

        ''' <summary>
        ''' The monitoring thread is stopped and joined first, so it adds no monitor afterwards, then
        ''' the thread monitors are disposed. With no monitoring thread, StopMonitoring only logs a
        ''' warning.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            StopMonitoring()
            For Each singleThreadMonitor As SingleThreadCpuCoreUsageAbortConditionMonitor In SingleThreadMonitors.Values
                singleThreadMonitor.Dispose()
            Next
        End Sub

    End Class

End Namespace
