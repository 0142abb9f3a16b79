' Reports an abort condition that becomes true once more than one second has passed since
' construction and stays true afterwards. The runtime limit itself is the maximumRuntime passed to
' the base as its maximum timespan, and the reason text formats the base's true-timespan with no
' decimals.
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public Class RuntimeLimitAbortConditionMonitor
        Inherits AbortConditionMonitorBase

        Private ReadOnly monitorStartTimestamp As DateTime

        Public Sub New(ByVal maximumRuntime As TimeSpan, averagingTimespan As TimeSpan)
            MyBase.New(maximumRuntime, averagingTimespan)
            monitorStartTimestamp = Date.Now
        End Sub

        Protected Overrides Function GetFriendlyName() As String
            Return "Runtime Limit"
        End Function
        Protected Overrides Function GetParamsString() As String
            Return "process is active"
        End Function

        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            Return Date.Now.Subtract(monitorStartTimestamp).TotalSeconds > 1
        End Function

        Protected Overrides Function GetAbortReason() As String
            Return String.Format("runtime limit of {0:0} seconds reached", GetAbortConditionTrueTimespan.TotalSeconds)
        End Function

    End Class
End Namespace
