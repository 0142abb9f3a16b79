' Carries a file path and event kind from file monitoring; the Failure and NewContent constructors
' also fill the matching optional property.
Namespace VALSALOR.Tools.ProcessMonitoring
    Public Class FileMonitoringEventArgs
        Inherits EventArgs
        Public Property EventKind As FileMonitoringEventKind
        Public Property FilePath As String

        'Optional params
        Public Property FailureMessage As String
        Public Property AddedLines As IEnumerable(Of String)

        ''' <summary>
        ''' Leaves FailureMessage and AddedLines at Nothing whatever kind is passed, so handlers
        ''' must not rely on them being set for every Failure or NewContent event.
        ''' </summary>
        Public Sub New(ByVal filePath_p As String, ByVal eventKind_p As FileMonitoringEventKind)
            Me.FilePath = filePath_p
            Me.EventKind = eventKind_p
        End Sub

        Public Sub New(ByVal filePath_p As String, ByVal failureMessage_p As String)
            Me.FilePath = filePath_p
            Me.EventKind = FileMonitoringEventKind.Failure
            Me.FailureMessage = failureMessage_p
        End Sub

        Public Sub New(ByVal filePath_p As String, ByVal addedLines_p As IEnumerable(Of String))
            Me.FilePath = filePath_p
            Me.EventKind = FileMonitoringEventKind.NewContent
            Me.AddedLines = addedLines_p
        End Sub
    End Class
End Namespace
