' Runs an abort condition check on its own background thread: derived classes report the current
' state, and the loop turns that state into change events and a latched abort flag.
' StartMonitoringAsync prepares the shared state and starts the thread, StartMonitoring polls once
' per averaging time span, and StopMonitoring sets the stop flag and joins the thread.
' AbortConditionTriggered becomes true only after the condition has stayed true across consecutive
' polls for longer than the maximum time span, and it stays true until the next start.
Imports System.Threading
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public MustInherit Class AbortConditionMonitorBase
        Implements IAbortConditionMonitor

        Private ReadOnly averagingTimespan As TimeSpan
        ''' <summary>
        ''' How long the condition must stay true without a false poll before the abort flag is
        ''' latched; it is checked only once per poll.
        ''' </summary>
        Private ReadOnly maximumTimespan As TimeSpan

        Private monitoringThread As Thread = Nothing

        Protected MustOverride Function GetFriendlyName() As String
        Protected MustOverride Function GetParamsString() As String
        Protected MustOverride Function GetAbortReason() As String
        ''' <summary>
        ''' Called on the monitoring thread once per poll; True means the abort condition holds
        ''' right now.
        ''' </summary>
        Protected MustOverride Function GetCurrentMonitorAbortConditionState() As Boolean

        Protected Shared ReadOnly log As Logger = Nlog.LogManager.GetCurrentClassLogger

        Protected Sub New(ByVal maximumTimespan As TimeSpan, ByVal averagingTimespan As TimeSpan)
            Me.maximumTimespan = maximumTimespan
            Me.averagingTimespan = averagingTimespan
        End Sub

        ''' <summary>
        ''' Only one polling thread may exist; a second call while it exists only logs a warning.
        ''' Both flags and the start of a true run are reset, so a stopped monitor can be started
        ''' again and counts its full time span anew.
        ''' </summary>
        Public Sub StartMonitoringAsync() Implements IAbortConditionMonitor.StartMonitoringAsync
            If monitoringThread Is Nothing Then
                log.Debug("starting monitoring thread now")
                AbortConditionTriggered_lp = False
                StopMonitoringRequested = False
                ClearAbortConditionTrueSince()
                monitoringThread = New Thread(AddressOf StartMonitoring)
                monitoringThread.Start()
            Else
                log.Warn("cannot start Monitoring, the thread exists")
            End If
        End Sub

        ''' <summary>
        ''' Blocks the caller until the polling thread has left its loop, which happens within about
        ''' 10 ms after the current poll returns. A not-triggered event is then raised on the
        ''' caller's thread whatever the last state was. AbortConditionTriggered keeps its value, so
        ''' AbortReason can still be read after stopping.
        ''' </summary>
        Public Sub StopMonitoring() Implements IAbortConditionMonitor.StopMonitoring
            If monitoringThread IsNot Nothing Then
                log.Debug("stopping monitoring thread...")
                StopMonitoringRequested = True
                monitoringThread.Join()
                monitoringThread = Nothing
                RaiseEvent AbortConditionMonitorTriggered(Me, New AbortConditionMonitorTriggeredEventArgs(False, GetFriendlyName, GetParamsString))
                log.Info("monitoring thread stopped!")
            Else
                log.Warn("cannot stop monitoring, no thread exists")
            End If
        End Sub

        ''' <summary>
        ''' The derived class is asked for its reason only once the latched flag is set.
        ''' </summary>
        Public ReadOnly Property AbortReason As String Implements IAbortConditionMonitor.AbortReason
            Get
                If AbortConditionTriggered Then
                    Return GetAbortReason()
                Else
                    Return "none"
                End If
            End Get
        End Property

        Public Function GetMonitorConditionsInfo() As List(Of String) Implements IAbortConditionMonitor.GetMonitorConditionsInfo
            Dim info As New List(Of String)
            ' Example: the friendly name "Runtime" with a 5 second maximum gives " -
            ' Runtime...........: <params>  max. 5 Seconds".
            info.Add(String.Format(" - {0}: {1}  max. {2} Seconds", StringFixLen(GetFriendlyName(), 18, "."c), GetParamsString(), maximumTimespan.TotalSeconds))
            Return info
        End Function

        ''' <summary>
        ''' Appending length fill characters always leaves enough to cut from, so the result is
        ''' exactly length characters: shorter strings are padded and longer ones truncated.
        ''' </summary>
        Private Function StringFixLen(ByVal str As String, ByVal length As Integer, ByVal fillChar As Char) As String
            Dim sb As New System.Text.StringBuilder(str)
            For i As Integer = 1 To length
                sb.Append(fillChar)
            Next
            sb.Length = length
            Return sb.ToString
        End Function

        Public Event ProcessMonitoringStarted(ByVal sender As Object, ByVal e As ProcessMonitoringStartedEventArgs) Implements IAbortConditionMonitor.ProcessMonitoringStarted

        Public Event AbortConditionMonitorTriggered(ByVal sender As Object, ByVal e As AbortConditionMonitorTriggeredEventArgs) Implements IAbortConditionMonitor.AbortConditionMonitorTriggered

        ''' <summary>
        ''' Only the monitoring thread sets this flag, but any thread may read it; AcquireReaderLock
        ''' and AcquireWriterLock throw if the lock is not granted within 10 ms.
        ''' </summary>
        Private ReadOnly AbortConditionTriggeredLock As New ReaderWriterLock
        Private AbortConditionTriggered_lp As Boolean = False
        Public ReadOnly Property AbortConditionTriggered As Boolean Implements IAbortConditionMonitor.AbortConditionTriggered
            Get
                AbortConditionTriggeredLock.AcquireReaderLock(10)
                Dim value = AbortConditionTriggered_lp
                AbortConditionTriggeredLock.ReleaseReaderLock()
                Return value
            End Get
        End Property
        Private Sub SetAbortConditionTriggered()
            AbortConditionTriggeredLock.AcquireWriterLock(10)
            AbortConditionTriggered_lp = True
            AbortConditionTriggeredLock.ReleaseWriterLock()
        End Sub

        ''' <summary>
        ''' Body of the monitoring thread, named after the monitor; handlers of both events raised
        ''' here run on this thread.
        ''' </summary>
        Private Sub StartMonitoring()
            SetIsRunning(True)
            ' Last state reported by an event; because it starts False, a first false poll raises
            ' nothing and a first true poll raises a triggered event.
            Dim CurrentMonitorAbortConditionState As Boolean = False
            RaiseEvent ProcessMonitoringStarted(Me, New ProcessMonitoringStartedEventArgs)
            Thread.CurrentThread.Name = Me.GetFriendlyName()
            Do
                Dim monitorAbortConditionState = GetCurrentMonitorAbortConditionState()
                If monitorAbortConditionState <> CurrentMonitorAbortConditionState Then
                    If monitorAbortConditionState Then
                        RaiseEvent AbortConditionMonitorTriggered(Me, New AbortConditionMonitorTriggeredEventArgs(True, GetFriendlyName(), GetParamsString))
                    Else
                        RaiseEvent AbortConditionMonitorTriggered(Me, New AbortConditionMonitorTriggeredEventArgs(False, GetFriendlyName(), GetParamsString))
                    End If
                    CurrentMonitorAbortConditionState = monitorAbortConditionState
                End If

                ' Example with 100 ms polls and a 5 s maximum: the first true poll at t=0 stores
                ' the timestamp, and the first true poll after t=5 s latches the flag. A single
                ' false poll in between clears the timestamp, so the count starts over.
                If monitorAbortConditionState Then
                    If AbortConditionTrueSinceIsSet() = False Then
                        log.Trace("SetAbortConditionTrueSince")
                        SetAbortConditionTrueSince(DateTime.Now)
                    End If
                    If GetAbortConditionTrueTimespan() > maximumTimespan Then
                        log.Trace("SetAbortConditionTriggered")
                        SetAbortConditionTriggered()
                    End If
                Else
                    ' TimeSpan.MinValue is the not-set marker from GetAbortConditionTrueTimespan,
                    ' so only an existing timestamp is cleared.
                    If GetAbortConditionTrueTimespan() <> TimeSpan.MinValue Then
                        log.Trace("clearing AbortConditionTrueSince")
                        ClearAbortConditionTrueSince()
                    End If
                End If

                ' A stop request ends this wait within one 10 ms step; even a zero averaging span
                ' sleeps once per poll.
                Dim waitUntil As DateTime = DateTime.Now.Add(averagingTimespan)
                Do
                    Thread.Sleep(10) 'this way there is no unnecessary waiting for termination of the loop
                    If StopMonitoringRequested Then
                        Exit Do
                    End If
                Loop Until DateTime.Now > waitUntil

            Loop Until StopMonitoringRequested
            SetIsRunning(False)
        End Sub

        Private stopMonitoringRequested_lp As Boolean = False
        ''' <summary>
        ''' Written by the thread calling StopMonitoring and read by the polling thread; the memory
        ''' barriers make the write visible to the loop without a lock.
        ''' </summary>
        Private Property StopMonitoringRequested As Boolean
            Get
                Dim tmp As Boolean = stopMonitoringRequested_lp
                Thread.MemoryBarrier()
                Return tmp
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier()
                stopMonitoringRequested_lp = value
            End Set
        End Property

        Private ReadOnly isRunningLock As New ReaderWriterLock
        Private isRunning_lp As Boolean = False
        Public ReadOnly Property IsRunning As Boolean Implements IAbortConditionMonitor.IsRunning
            Get
                isRunningLock.AcquireReaderLock(10)
                Dim value = isRunning_lp
                isRunningLock.ReleaseReaderLock()
                Return value
            End Get
        End Property
        Private Sub SetIsRunning(ByVal isRunning As Boolean)
            log.Trace("SetIsRunning to {0}", isRunning)
            isRunningLock.AcquireWriterLock(10)
            isRunning_lp = isRunning
            isRunningLock.ReleaseWriterLock()
        End Sub

        Private Function AbortConditionTrueSinceIsSet() As Boolean
            Return GetAbortConditionTrueSince() <> DateTime.MinValue
        End Function

        Private ReadOnly abortConditionTrueSinceLock As New ReaderWriterLock
        Private abortConditionTrueSince_lp As DateTime = DateTime.MinValue
        Private Function GetAbortConditionTrueSince() As DateTime
            abortConditionTrueSinceLock.AcquireReaderLock(10)
            Dim value = abortConditionTrueSince_lp
            abortConditionTrueSinceLock.ReleaseReaderLock()
            Return value
        End Function

        ''' <summary>
        ''' Stores the timestamp only when clearing or when none is set, so repeated calls during
        ''' one true run keep the time of its first true poll.
        ''' </summary>
        Private Sub SetAbortConditionTrueSince(ByVal timestamp As DateTime)
            If timestamp = DateTime.MinValue OrElse GetAbortConditionTrueSince() = DateTime.MinValue Then
                abortConditionTrueSinceLock.AcquireWriterLock(10)
                abortConditionTrueSince_lp = timestamp
                abortConditionTrueSinceLock.ReleaseWriterLock()
            End If
        End Sub

        Private Sub ClearAbortConditionTrueSince()
            SetAbortConditionTrueSince(DateTime.MinValue)
        End Sub

        ''' <summary>
        ''' Elapsed time since the first true poll of the current run, or TimeSpan.MinValue when no
        ''' run is recorded.
        ''' </summary>
        Protected Function GetAbortConditionTrueTimespan() As TimeSpan
            Dim timestamp = GetAbortConditionTrueSince()
            If timestamp <> DateTime.MinValue Then
                Return DateTime.Now.Subtract(timestamp)
            Else
                Return TimeSpan.MinValue
            End If
        End Function

        ''' <summary>
        ''' When a thread exists, Dispose also raises the final not-triggered event; without one it
        ''' only logs a warning.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IAbortConditionMonitor.Dispose
            StopMonitoring()
        End Sub

    End Class
End Namespace
