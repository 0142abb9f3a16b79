' Triggers when none of the files matching a directory and filemask has been written to within a
' maximum timespan. The base class refreshes the file list on its monitoring thread and then calls
' GetCurrentMonitorAbortConditionState, which compares each file's last write time with the
' current time. Checks stay suspended for one maximum timespan after construction.
Imports System.IO

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring

    ''' <summary>
    ''' Trigger if a file is not modified within a given timespan
    ''' </summary>
    Public Class FileLastWriteTimeAbortConditionMonitor
        Inherits FileAbortConditionMonitorBase

        Private maximumTimespan_lp As TimeSpan

        Sub New(ByVal directoryWithFilesToBeMonitored As DirectoryInfo, ByVal filemaskForFilesToBeMonitored As String, ByVal includeExistingFiles As Boolean, ByVal maximumTimespan As TimeSpan)
            MyBase.New(directoryWithFilesToBeMonitored, filemaskForFilesToBeMonitored, includeExistingFiles)
            maximumTimespan_lp = maximumTimespan
            ' The suspension runs from construction, not from StartMonitoringAsync. With a 60
            ' second timespan and a start 10 seconds after construction, the earliest trigger
            ' comes about 50 seconds after the start.
            monitorSuspendUntilTimestamp = Date.Now.Add(maximumTimespan)
        End Sub

        ''' <summary>
        ''' Specify the name and other information for this specific
        ''' type of monitor
        ''' </summary>
        Protected Overrides Function GetFriendlyName() As String
            Return "FileLastWriteTime"
        End Function
        ''' <summary>
        ''' returns a string containing the params specified
        ''' </summary>
        Protected Overrides Function GetParamsString() As String
            Return "no matching file modified"
        End Function

        ''' <summary>
        ''' Used to ignore any triggers before startup has completed
        ''' </summary>
        Private monitorSuspendUntilTimestamp As Date

        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            ' With no matching file there is nothing to judge, so an empty or missing set of files
            ' never triggers.
            If FilesToMonitorCollection.Count = 0 Then
                log.Trace("No file to monitor found, ignoring trigger")
                Return False
            End If
            If Date.Now < monitorSuspendUntilTimestamp Then
                log.Trace("the monitor will not start until {0}", monitorSuspendUntilTimestamp)
                Return False
            End If
            For Each monitoredFile_DPNE_L In FilesToMonitorCollection
                ' Both this local last write time and Date.Now are local times, so the comparison
                ' is consistent.
                Dim lastWriteTime = File.GetLastWriteTime(monitoredFile_DPNE_L)
                ' One recently written file is enough to keep the monitor quiet. With a 60 second
                ' timespan, a file written 30 seconds ago returns False at once. True is returned
                ' only when every monitored file is older than the window.
                If lastWriteTime > Date.Now.Subtract(maximumTimespan_lp) Then
                    log.Trace("file {0} has a lastWriteTime of {1} which is within the maxumumTimespan of {2} sec.", monitoredFile_DPNE_L, lastWriteTime, maximumTimespan_lp)
                    Return False
                End If
            Next
            log.Debug("not one of the following monitored files was modified within the last {0} seconds!", maximumTimespan_lp)
            Return True
        End Function

        Public Overrides Function GetMonitorConditionsInfo() As System.Collections.Generic.List(Of String)
            Dim returnValue As New List(Of String)
            returnValue.Add(String.Format(" - File LastWriteTime: minimum one write within {0} sec.", maximumTimespan_lp.TotalSeconds))
            returnValue.AddRange(MyBase.GetMonitorConditionsInfo)
            Return returnValue

        End Function


        Public Overrides ReadOnly Property AbortReason() As String
            Get
                Return String.Format("none of the monitored files was written to within {0} sec.", maximumTimespan_lp.TotalSeconds)
            End Get
        End Property

    End Class

End Namespace
