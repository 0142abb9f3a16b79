' Event data with two writable flags, CancelMonitoring and KillMonitoredProcess, both False until
' a handler sets them. Because handlers receive the same object, the code raising the event can
' read their choice after the event returns.
Namespace VALSALOR.Tools.ProcessMonitoring
    Public Class ProcessMonitoringLoopEventArgs
        Inherits EventArgs

        Private CancelMonitoring_lp As Boolean = False
        Public Property CancelMonitoring As Boolean
            Get
                Return CancelMonitoring_lp
            End Get
            Set(ByVal value As Boolean)
                CancelMonitoring_lp = value
            End Set
        End Property

        Private KillMonitoredProcess_lp As Boolean = False
        Public Property KillMonitoredProcess As Boolean
            Get
                Return KillMonitoredProcess_lp
            End Get
            Set(ByVal value As Boolean)
                KillMonitoredProcess_lp = value
            End Set
        End Property
    End Class
End Namespace
