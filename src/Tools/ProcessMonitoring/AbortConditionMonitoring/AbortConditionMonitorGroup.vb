Imports System.Threading

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring

    ''' <summary>
    ''' Used to monitor one or more abort conditions, triggers if at least
    ''' one abort condition is detected.
    ''' </summary>
    Public Class AbortConditionMonitorGroup
        Implements IAbortConditionMonitor

        Private abortConditionMonitors As New List(Of IAbortConditionMonitor)

        ''' <summary>
        ''' adds a condition to be monitored by this group
        ''' </summary>
        Public Sub Add(ByVal abortConditionMonitor As IAbortConditionMonitor)
            ' These handlers are removed only in Dispose. A monitor added here should be released
            ' through the group's Dispose, not on its own.
            AddHandler abortConditionMonitor.ProcessMonitoringStarted, AddressOf AbortConditionMonitorProcessMonitoringStarted
            AddHandler abortConditionMonitor.AbortConditionMonitorTriggered, AddressOf AbortConditionMonitorTriggeredForward
            abortConditionMonitors.Add(abortConditionMonitor)
        End Sub

        ''' <summary>
        ''' starts monitoring of all abort conditions, waits briefly
        ''' and reports that monitoring has started
        ''' </summary>
        Public Sub StartMonitoringAsync() Implements IAbortConditionMonitor.StartMonitoringAsync
            For Each abortConditionMonitor In abortConditionMonitors
                abortConditionMonitor.StartMonitoringAsync()
            Next
            ' Child monitors start their own threads and set IsRunning there. The 20 ms pause
            ' gives them a moment, but a child can still report IsRunning False when
            ' ProcessMonitoringStarted is raised below.
            Thread.Sleep(20)

            RaiseEvent ProcessMonitoringStarted(Me, New ProcessMonitoringStartedEventArgs)
        End Sub

        Private Sub AbortConditionMonitorProcessMonitoringStarted(ByVal sender As Object, ByVal e As ProcessMonitoringStartedEventArgs)
            For Each monitor In abortConditionMonitors
                If monitor.IsRunning = False Then
                    'one of the monitors is not running, monitoring may still be starting up
                    Return
                End If
            Next
        End Sub

        Public Sub StopMonitoring() Implements IAbortConditionMonitor.StopMonitoring
            For Each abortConditionMonitor In abortConditionMonitors
                abortConditionMonitor.StopMonitoring()
            Next
        End Sub

        ''' <summary>
        ''' Returns True if at least one abort condition monitor is running
        ''' </summary>
        Public ReadOnly Property IsRunning() As Boolean Implements IAbortConditionMonitor.IsRunning
            Get
                ' An empty group is never running and never triggers.
                For Each abortConditionMonitor In abortConditionMonitors
                    If abortConditionMonitor.IsRunning = True Then Return True
                Next
                'no running monitors found
                Return False
            End Get
        End Property

        ''' <summary>
        ''' returns True if at least one abortCondition is triggered
        ''' </summary>
        Public ReadOnly Property AbortConditionTriggered() As Boolean Implements IAbortConditionMonitor.AbortConditionTriggered
            Get
                For Each abortConditionMonitor In abortConditionMonitors
                    If abortConditionMonitor.AbortConditionTriggered = True Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' 'returns the abortReason of the first triggered monitor
        ''' </summary>
        Public ReadOnly Property AbortReason() As String Implements IAbortConditionMonitor.AbortReason
            Get
                ' Monitors are checked in the order they were added, so that order decides which
                ' reason is reported when several have triggered. "none" covers both no trigger
                ' and an empty group.
                For Each abortConditionMonitor In abortConditionMonitors
                    If abortConditionMonitor.AbortConditionTriggered = True Then Return abortConditionMonitor.AbortReason
                Next
                Return "none"
            End Get
        End Property


        ''' <summary>
        ''' Lines are concatenated in the order the monitors were added.
        ''' </summary>
        Public Function GetMonitorConditionsInfo() As List(Of String) Implements IAbortConditionMonitor.GetMonitorConditionsInfo
            Dim returnValue As New List(Of String)
            For Each abortConditionMonitor In abortConditionMonitors
                returnValue.AddRange(abortConditionMonitor.GetMonitorConditionsInfo)
            Next
            Return returnValue

        End Function


        Public Event ProcessMonitoringStarted(ByVal sender As Object, ByVal e As ProcessMonitoringStartedEventArgs) Implements IAbortConditionMonitor.ProcessMonitoringStarted

        Public Event AbortConditionMonitorTriggered(ByVal sender As Object, ByVal e As AbortConditionMonitorTriggeredEventArgs) Implements IAbortConditionMonitor.AbortConditionMonitorTriggered

        ''' <summary>
        ''' Children's events are re-raised with the group as sender and the same event args, so
        ''' listeners cannot tell which child fired from the sender.
        ''' </summary>
        Private Sub AbortConditionMonitorTriggeredForward(ByVal sender As Object, ByVal e As AbortConditionMonitorTriggeredEventArgs)
            RaiseEvent AbortConditionMonitorTriggered(Me, e)
        End Sub

        ''' <summary>
        ''' Each child is stopped and disposed, but the list is kept. The group should not be
        ''' started again after this.
        ''' </summary>
        Public Sub Dispose() Implements IAbortConditionMonitor.Dispose
            For Each abortConditionMonitor In abortConditionMonitors
                RemoveHandler abortConditionMonitor.ProcessMonitoringStarted, AddressOf AbortConditionMonitorProcessMonitoringStarted
                RemoveHandler abortConditionMonitor.AbortConditionMonitorTriggered, AddressOf AbortConditionMonitorTriggeredForward
                abortConditionMonitor.Dispose()
            Next
        End Sub
    End Class

End Namespace
