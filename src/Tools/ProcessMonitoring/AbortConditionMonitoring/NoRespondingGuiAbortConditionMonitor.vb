' Reports an abort condition while the monitored process's GUI does not respond, reading the
' provider's GuiIsResponding on each check. The constructor only forwards the provider and
' timespans to the base, and the reason text reports the true-timespan that the base provides.
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public Class NoRespondingGuiAbortConditionMonitor
        Inherits ProcessAbortConditionMonitorBase

        Public Sub New(ByVal processToMonitor As IProcessStateProvider, ByVal maximumTimespanWithNoRespondingGui As TimeSpan, averagingTimespan As TimeSpan)
            MyBase.New(processToMonitor, maximumTimespanWithNoRespondingGui, averagingTimespan)
        End Sub

        Protected Overrides Function GetFriendlyName() As String
            Return "No responding GUI"
        End Function
        Protected Overrides Function GetParamsString() As String
            Return "not responding"
        End Function

        Protected Overrides Function GetAbortReason() As String
            Return String.Format("process GUI did not respond for {0} seconds", GetAbortConditionTrueTimespan.TotalSeconds)
        End Function

        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            Return processToMonitor.GuiIsResponding = False
        End Function

    End Class

End Namespace
