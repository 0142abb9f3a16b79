Namespace VALSALOR.Tools.ProcessMonitoring

    ''' <summary>
    ''' Explicit values keep the numbers fixed if members are reordered.
    ''' </summary>
    Public Enum FileMonitoringEventKind As Integer
        WaitingForFile = 0
        WaitingForFileCanceled = 1
        MonitoringStarted = 2
        NewContent = 3
        Failure = 4
        MonitoringStopped = 5
    End Enum

    Public Interface IFileMonitor
        Inherits IDisposable

        ''' <summary>
        ''' Optional defaults are copied into each caller's call, so changing 5 or False affects
        ''' only callers that are recompiled.
        ''' </summary>
        Sub StartMonitoring(Optional tailFromBeginning As Boolean = False, Optional tailForceSeconds As Integer = 5)
        Sub StopMonitoring()

        ''' <summary>
        ''' Declared with parameters rather than a delegate type, so Visual Basic generates the
        ''' handler delegate; subscribe with Handles or AddHandler.
        ''' </summary>
        Event FileMonitoringEvent(sender As Object, e As FileMonitoringEventArgs)
    End Interface

End Namespace
