' Outcome codes that ProcessMonitor reports for how monitoring ended.
Namespace VALSALOR.Tools.ProcessMonitoring.Results

    <Serializable>
    Public Enum ProcessEndType As Integer
        NoProcessFound = 0
        Normal = 1
        Terminated = 2
        StillRunning = 3
    End Enum

End Namespace
