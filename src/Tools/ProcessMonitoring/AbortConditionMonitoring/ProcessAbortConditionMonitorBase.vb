' Shared base for monitors that watch a process. The constructor stores the provider and calls its
' Run so sampling starts before any check. Dispose disposes the base first, then the provider.
Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public MustInherit Class ProcessAbortConditionMonitorBase
        Inherits AbortConditionMonitorBase

        Protected processToMonitor As IProcessStateProvider

        Protected Sub New(ByVal processToMonitor As IProcessStateProvider, ByVal maximumTimespan As TimeSpan, averagingTimespan As TimeSpan)
            MyBase.New(maximumTimespan, averagingTimespan)
            Me.processToMonitor = processToMonitor
            processToMonitor.Run()
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            If processToMonitor IsNot Nothing Then
                processToMonitor.Dispose()
            End If
        End Sub

    End Class
End Namespace
