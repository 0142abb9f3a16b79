' Reports the CPU usage and liveness of one thread of a monitored process. Initialize stores the
' ProcessThread and the owning process provider. CPU core usage comes from TotalProcessorTime
' deltas between calls. HasExited treats the thread as gone when the process has exited, when its
' id is no longer among the process threads, or when it is Terminated.
Imports NLog
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public Class ProcessThreadStateProvider
        Implements IProcessThreadStateProvider

        Private Shared ReadOnly log As Logger = LogManager.GetCurrentClassLogger

        Private process As IProcessStateProvider
        Private processThread As ProcessThread

        Public Sub Initialize(ByVal processThread As System.Diagnostics.ProcessThread, process As IProcessStateProvider) Implements IProcessThreadStateProvider.Initialize
            Me.processThread = processThread
            Me.process = process
        End Sub

        Public ReadOnly Property ThreadId As Integer Implements IProcessThreadStateProvider.ThreadId
            Get
                Return processThread.Id
            End Get
        End Property

        ''' <summary>
        ''' Not divided by core count, so 100 means one full core: 80 ms of thread time over 100 ms
        ''' of wall time gives 80. The first call only stores a baseline and returns -1.
        ''' </summary>
        Public Function GetCpuCoreUsagePercent() As Double Implements IProcessThreadStateProvider.GetCpuCoreUsagePercent

            Static lastScanDate As DateTime = Date.MinValue
            Static lastTotalProcessorTime As TimeSpan = TimeSpan.MinValue
            Dim cpuCoreUsagePercent As Double = -1
            Try
                If lastTotalProcessorTime <> TimeSpan.MinValue Then
                    Dim timeSinceLastSample As TimeSpan = DateTime.Now.Subtract(lastScanDate)
                    Dim processTimeUsageInThisTimeFrame As TimeSpan = processThread.TotalProcessorTime.Subtract(lastTotalProcessorTime)
                    cpuCoreUsagePercent = ((100D / timeSinceLastSample.TotalMilliseconds) * processTimeUsageInThisTimeFrame.TotalMilliseconds)
                End If
                lastScanDate = DateTime.Now
                lastTotalProcessorTime = processThread.TotalProcessorTime
            Catch ex As Exception
                log.Warn("cannot get cpuCoreUsagePercent of the monitored thread #{0} with threadState {1}!", processThread.Id, processThread.ThreadState)
                For Each t As ProcessThread In process.GetProcessThreads()
                    log.Info("current ProcessThread: #{0}", t.Id)
                Next
                Return -1
            End Try
            Return cpuCoreUsagePercent
        End Function

        Public ReadOnly Property HasExited As Boolean Implements IProcessThreadStateProvider.HasExited
            Get
                If process.HasExited Then Return True
                ' The id check runs before ThreadState is read, so a thread no longer listed
                ' counts as exited without its state being touched.
                If Not ThreadIsAttachedToProcess() Then Return True
                Return processThread.ThreadState = System.Diagnostics.ThreadState.Terminated
            End Get
        End Property

        Private Function ThreadIsAttachedToProcess() As Boolean
            For Each t As ProcessThread In process.GetProcessThreads()
                If t.Id = processThread.Id Then Return True
            Next
            Return False
        End Function
    End Class

End Namespace
