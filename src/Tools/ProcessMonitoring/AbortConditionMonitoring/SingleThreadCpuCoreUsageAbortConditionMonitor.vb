' Checks one thread's CPU core usage against a percentage threshold, using the process provider
' for the base and a thread provider for the readings. ThreadCpuCoreUsageAbortConditionMonitor
' creates one instance per thread id and reads MonitoredThread to find exited threads.
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Friend Class SingleThreadCpuCoreUsageAbortConditionMonitor
        Inherits ProcessAbortConditionMonitorBase

        Private threadToMonitor As IProcessThreadStateProvider
        Private usagePercent_lp As Double

        Public Sub New(ByVal processToMonitor As IProcessStateProvider, threadToMonitor As IProcessThreadStateProvider, ByVal usagePercent As Double, ByVal maximumRuntime As TimeSpan, averagingTimespan As TimeSpan)
            MyBase.New(processToMonitor, maximumRuntime, averagingTimespan)
            Me.threadToMonitor = threadToMonitor
            usagePercent_lp = usagePercent
        End Sub

        Friend ReadOnly Property MonitoredThread As IProcessThreadStateProvider
            Get
                Return threadToMonitor
            End Get
        End Property

        Protected Overrides Function GetFriendlyName() As String
            Return String.Format("CpuCore-Usage of Thread #{0}", MonitoredThread.ThreadId)
        End Function

        Protected Overrides Function GetParamsString() As String
            Return String.Format("is higher then {0}%", usagePercent_lp)
        End Function
        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            ' An exited thread reports False, so it does not keep the condition true while it
            ' waits to be removed.
            If MonitoredThread.HasExited Then Return False
            ' The -1 returned on the first call or on failure is below any non-negative threshold,
            ' so those checks count as false.
            Return MonitoredThread.GetCpuCoreUsagePercent > usagePercent_lp
        End Function
        Protected Overrides Function GetAbortReason() As String
            Return String.Format("the CpuCore usage of Thread #{0} was higher then {1}% for more then {2} seconds", MonitoredThread.ThreadId, usagePercent_lp, GetAbortConditionTrueTimespan.TotalSeconds)
        End Function

    End Class
End Namespace
