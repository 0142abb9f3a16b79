' Builds one combined abort monitor for a process from its termination trigger rules. A single
' ProcessStateProvider is created and initialized once with the process and the configured core
' count. Every process-based monitor receives that same instance, while the file monitors get only
' their directory settings. Each rule is switched on by a sentinel: a time span above
' TimeSpan.MinValue, a unit value above -1, or a directory that is not Nothing. All selected
' monitors go into one AbortConditionMonitorGroup that is returned as the single monitor; it is
' empty when no rule is enabled.
Imports VALSALOR.Tools.ProcessMonitoring.Configuration

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public Class AbortConditionMonitorFactory
        Implements IAbortConditionMonitorFactory

        Public Function GetAbortConditionMonitor(ByVal process As Process, ByVal triggerRules As TerminationTriggerRules) As IAbortConditionMonitor Implements IAbortConditionMonitorFactory.GetAbortConditionMonitor
            Dim monitors As New AbortConditionMonitorGroup

            Dim processStateProvider As IProcessStateProvider = New ProcessStateProvider
            processStateProvider.Initialize(process, triggerRules.CpuUsage.Cores)

            ' A runtime limit of TimeSpan.Zero still counts as enabled, since only MinValue
            ' switches it off; the runtime and GUI monitors poll every 100 ms instead of using a
            ' configured averaging span.
            If triggerRules.runtimeLimit > TimeSpan.MinValue Then
                monitors.Add(New RuntimeLimitAbortConditionMonitor(triggerRules.runtimeLimit, TimeSpan.FromMilliseconds(100)))
            End If
            If triggerRules.noRespondingGuiTimespan > TimeSpan.MinValue Then
                monitors.Add(New NoRespondingGuiAbortConditionMonitor(processStateProvider, triggerRules.noRespondingGuiTimespan, TimeSpan.FromMilliseconds(100)))
            End If
            ' Zero is a valid threshold here; only negative values switch a rule off. The low,
            ' high and static-offset rules become separate monitors of the same class that differ
            ' in measure mode, threshold, time span and averaging span.
            If triggerRules.CpuUsage.LowPercent.units > -1 Then
                monitors.Add(New CpuUsageAbsoluteAbortConditionMonitor(processStateProvider, CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.lowerThen, triggerRules.CpuUsage.LowPercent.units, triggerRules.CpuUsage.LowPercent.timespan, triggerRules.CpuUsage.LowPercent.averagingTimespan))
            End If
            If triggerRules.CpuUsage.HighPercent.units > -1 Then
                monitors.Add(New CpuUsageAbsoluteAbortConditionMonitor(processStateProvider, CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.higherThen, triggerRules.CpuUsage.HighPercent.units, triggerRules.CpuUsage.HighPercent.timespan, triggerRules.CpuUsage.HighPercent.averagingTimespan))
            End If
            If triggerRules.CpuUsage.StaticPercentOffset.units > -1 Then
                monitors.Add(New CpuUsageAbsoluteAbortConditionMonitor(processStateProvider, CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.percentWindow, triggerRules.CpuUsage.StaticPercentOffset.units, triggerRules.CpuUsage.StaticPercentOffset.timespan, triggerRules.CpuUsage.StaticPercentOffset.averagingTimespan))
            End If
            If triggerRules.CpuUsage.ThreadCpuCoreHighPercent.units > -1 Then
                monitors.Add(New ThreadCpuCoreUsageAbortConditionMonitor(processStateProvider, triggerRules.CpuUsage.ThreadCpuCoreHighPercent.units, triggerRules.CpuUsage.ThreadCpuCoreHighPercent.timespan, triggerRules.CpuUsage.ThreadCpuCoreHighPercent.averagingTimespan))
            End If

            ' The memory set is chosen once and applies to all three memory monitors; total
            ' working set is used unless the private working set is requested.
            Dim selectedMemorySet As MemoryUsageAbsoluteAbortConditionMonitor.MemorySet = MemoryUsageAbsoluteAbortConditionMonitor.MemorySet.totalWorkingSet
            If triggerRules.MemoryUsage.UsePrivateWorkingSet Then
                selectedMemorySet = MemoryUsageAbsoluteAbortConditionMonitor.MemorySet.privateWorkingSet
            End If
            If triggerRules.MemoryUsage.LowMb.units > -1 Then
                monitors.Add(New MemoryUsageAbsoluteAbortConditionMonitor(processStateProvider, MemoryUsageAbsoluteAbortConditionMonitor.MeasureMode.lowerThen, selectedMemorySet, triggerRules.MemoryUsage.LowMb.units, triggerRules.MemoryUsage.LowMb.timespan, triggerRules.MemoryUsage.LowMb.averagingTimespan))
            End If
            If triggerRules.MemoryUsage.HighMb.units > -1 Then
                monitors.Add(New MemoryUsageAbsoluteAbortConditionMonitor(processStateProvider, MemoryUsageAbsoluteAbortConditionMonitor.MeasureMode.higherThen, selectedMemorySet, triggerRules.MemoryUsage.HighMb.units, triggerRules.MemoryUsage.HighMb.timespan, triggerRules.MemoryUsage.HighMb.averagingTimespan))
            End If
            If triggerRules.MemoryUsage.StaticMbOffset.units > -1 Then
                monitors.Add(New MemoryUsageAbsoluteAbortConditionMonitor(processStateProvider, MemoryUsageAbsoluteAbortConditionMonitor.MeasureMode.percentWindow, selectedMemorySet, triggerRules.MemoryUsage.StaticMbOffset.units, triggerRules.MemoryUsage.StaticMbOffset.timespan, triggerRules.MemoryUsage.StaticMbOffset.averagingTimespan))
            End If

            ' Both file monitors share the IncludingExistingFiles setting but take directory, mask
            ' and trigger data from their own sections.
            If triggerRules.FileMonitoring.LastModifiedDateChanges.Directory IsNot Nothing Then
                monitors.Add(New FileLastWriteTimeAbortConditionMonitor(triggerRules.FileMonitoring.LastModifiedDateChanges.Directory, triggerRules.FileMonitoring.LastModifiedDateChanges.FileMask, triggerRules.FileMonitoring.IncludingExistingFiles, triggerRules.FileMonitoring.LastModifiedDateChanges.TriggerData))
            End If
            If triggerRules.FileMonitoring.ContainingText.Directory IsNot Nothing Then
                monitors.Add(New FileContentAbortConditionMonitor(triggerRules.FileMonitoring.ContainingText.Directory, triggerRules.FileMonitoring.ContainingText.FileMask, triggerRules.FileMonitoring.IncludingExistingFiles, triggerRules.FileMonitoring.ContainingText.TriggerData))
            End If

            Return monitors
        End Function

    End Class
End Namespace
