' Defines contracts for watching a process against TerminationTriggerRules. A factory builds an
' IAbortConditionMonitor for a Process. The monitor is started, reports whether an abort condition
' fired and why, and raises events when monitoring starts or a condition triggers.
' IProcessStateProvider samples a whole process (CPU, memory averaged over a timespan, threads,
' GUI responsiveness), and IProcessThreadStateProvider samples one thread against such a process
' provider.
Imports VALSALOR.Tools.ProcessMonitoring.Configuration

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring

    Public Interface IAbortConditionMonitor
        Inherits IDisposable

        ''' <summary>
        ''' ProcessMonitor calls this once, after hooking both events and reading the conditions
        ''' info, then polls AbortConditionTriggered every loop pass.
        ''' </summary>
        Sub StartMonitoringAsync()
        Sub StopMonitoring()

        ReadOnly Property IsRunning As Boolean
        ReadOnly Property AbortConditionTriggered As Boolean
        ''' <summary>
        ''' ProcessMonitor copies this into the result's TerminateReason when it kills the process.
        ''' </summary>
        ReadOnly Property AbortReason As String

        ''' <summary>
        ''' ProcessMonitor refreshes its conditions info from this at most about once a second.
        ''' </summary>
        Function GetMonitorConditionsInfo() As List(Of String)

        Event ProcessMonitoringStarted(sender As Object, e As ProcessMonitoringStartedEventArgs)
        Event AbortConditionMonitorTriggered(sender As Object, e As AbortConditionMonitorTriggeredEventArgs)
    End Interface

    Public Interface IAbortConditionMonitorFactory
        Function GetAbortConditionMonitor(process As Process, triggerRules As TerminationTriggerRules) As IAbortConditionMonitor
    End Interface

    Public Interface IProcessStateProvider
        Inherits IDisposable

        Sub Initialize(process As Process, processUsesNCores As Integer)
        Sub Run()
        Function GetCpuUsagePercent() As Double
        Function GetProcessThreads() As IEnumerable(Of ProcessThread)
        Function GetTotalMemoryUsageMb(averageTimespan As TimeSpan) As Double
        Function GetPrivateMemoryUsageMb(averageTimespan As TimeSpan) As Double

        ReadOnly Property GuiIsResponding As Boolean
        ReadOnly Property HasExited As Boolean
    End Interface

    Public Interface IProcessThreadStateProvider
        Sub Initialize(processThread As ProcessThread, process As IProcessStateProvider)

        ReadOnly Property ThreadId As Integer

        Function GetCpuCoreUsagePercent() As Double

        ReadOnly Property HasExited As Boolean
    End Interface

End Namespace
