Imports System.Threading
Imports VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.Results
Imports VALSALOR.Tools.ProcessMonitoring.ProcessLocation
Imports VALSALOR.Tools.ProcessMonitoring.Configuration

Namespace VALSALOR.Tools.ProcessMonitoring

#Region "Classes"


    ''' <summary>
    ''' Contract for a monitor that finds one process, watches it until it ends or is stopped, and
    ''' reports how it ended.
    ''' </summary>
    Public Interface IProcessMonitor
#Region "Events"
        ' Wenn bei der Prozess-Suche nach dem Zielprozess von der Kodierung aus ein warten-auf-upcoming-Process befohlen wurde,
        ' wird dieses Ereignis ausgelöst
        Event SearchingForProcess(sender As Object, e As SearchingForProcessEventArgs)
        Event ProcessLocated(sender As Object, e As ProcessLocatedEventArgs)
        Event ProcessMonitoringStarted(sender As Object, e As ProcessMonitoringStartedEventArgs)
        Event ProcessMonitoringLoop(sender As Object, e As ProcessMonitoringLoopEventArgs)
        Event AbortConditionMonitorTriggered(sender As Object, e As AbortConditionMonitorTriggeredEventArgs)
        Event KillingProcess(sender As Object, e As KillingProcessEventArgs)

#End Region 'Events

#Region "Methods"


        ''' läuft den Prozessmonitor
        ''' returns Ergebnis-Daten
        ''' <param name="monitoringSettings">Einstellungen und Regeln, die beachtet werden sollen</param>

        Function Run(monitoringSettings As Tools.ProcessMonitoring.Configuration.MonitoringSettings) As Tools.ProcessMonitoring.Results.ProcessMonitoringResults
#End Region 'Methods

        ' Aktuelle Status-Infos zu dem gerade überwachten Prozess
        ReadOnly Property MonitoredProcessInfo As Process

        ' Aktuelle Informationen zu den Bedingungen, die zur Terminierung führen können
        ReadOnly Property MonitorConditionsInfo As List(Of String)
    End Interface

    ''' <summary>
    ''' Run works synchronously on the caller's thread. The loop event is raised on that thread too.
    ''' </summary>
    Public Class ProcessMonitor
        Implements IProcessMonitor
#Region "Events"
        ' Wenn bei der Prozess-Suche nach dem Zielprozess von der Kodierung aus ein warten-auf-upcoming-Process befohlen wurde,
        ' wird dieses Ereignis ausgelöst
        Public Event SearchingForProcess(sender As Object, e As SearchingForProcessEventArgs) Implements IProcessMonitor.SearchingForProcess
        ' Prozess gefunden
        Public Event ProcessLocated(sender As Object, e As ProcessLocatedEventArgs) Implements IProcessMonitor.ProcessLocated
        ' Überwachung des Prozesses gestartet
        Public Event ProcessMonitoringStarted(sender As Object, e As ProcessMonitoringStartedEventArgs) Implements IProcessMonitor.ProcessMonitoringStarted
        ''' <summary>
        ''' Raised about every 10 ms while monitoring. Every raise passes the same args object. A
        ''' handler ends the loop by setting CancelMonitoring or KillMonitoredProcess on it.
        ''' </summary>
        Public Event ProcessMonitoringLoop(sender As Object, e As ProcessMonitoringLoopEventArgs) Implements IProcessMonitor.ProcessMonitoringLoop
        ''' <summary>
        ''' Forwarded with the original monitor as sender.
        ''' </summary>
        Public Event AbortConditionMonitorTriggered(sender As Object, e As AbortConditionMonitorTriggeredEventArgs) Implements IProcessMonitor.AbortConditionMonitorTriggered
        ''' <summary>
        ''' Raised before the process is killed. It is also raised when termination is only
        ''' simulated.
        ''' </summary>
        Public Event KillingProcess(sender As Object, e As KillingProcessEventArgs) Implements IProcessMonitor.KillingProcess

#End Region 'Events

#Region "Constructors"

        Public Sub New()

        End Sub

#End Region 'Constructors

#Region "Properties"

        ''' Momentan überwachter Prozess
        Public ReadOnly Property MonitoredProcessInfo As Process Implements IProcessMonitor.MonitoredProcessInfo
            Get
                ' Stays Nothing until a Run has found a process. It is not reset after Run
                ' returns.
                Return MonitoredProcessInfo_lp
            End Get
        End Property

        ''' Informationen über den Stand der Aktuellen Abort-Condition-Monitore
        Public ReadOnly Property MonitorConditionsInfo As List(Of String) Implements IProcessMonitor.MonitorConditionsInfo
            Get
                ' During monitoring this is refreshed at most once per second. After Run returns
                ' it still holds the last snapshot.
                Return MonitorConditionsInfo_lp
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        ''' Läuft den Prozessmonitor
        ''' <param name="monitoringSettings">Einstellungen und Regeln, die beachtet werden sollen</param>
        ''' gibt Ergebnis-Daten
        Public Function Run(monitoringSettings As Configuration.MonitoringSettings) As Results.ProcessMonitoringResults Implements IProcessMonitor.Run
            ' Prozess(e) zum Überwachen bestimmen
            Dim specificationFactory As IProcessSpecificationFactory = New ProcessSpecificationFactory()
            ' An id takes precedence over a name. With neither set, the group is empty and matches
            ' nothing, so Run ends with NoProcessFound.
            Dim processSpecification = specificationFactory.GetProcessSpecification(monitoringSettings.ProcessSpecification)

            ' Zielprozess finden
            Dim processToMonitor As Process = Nothing
            Dim processLocator As IProcessLocator = New ProcessLocator()
            AddHandler processLocator.WaitingForUpcomingProcess, AddressOf ProcessLocatorWaitingForUpcomingProcess
            AddHandler processLocator.ProcessLocated, AddressOf ProcessLocatedForward

            ' TimeSpan.MinValue means no waiting: the running processes are scanned once.
            If monitoringSettings.ProcessSpecification.waitForProcess = TimeSpan.MinValue Then
                processToMonitor = processLocator.FindProcess(processSpecification)
            Else
                processToMonitor = processLocator.FindProcess(processSpecification, monitoringSettings.ProcessSpecification.waitForProcess)
            End If

            ' Detached after the search, so locator events reach this monitor only while the
            ' search runs.
            RemoveHandler processLocator.WaitingForUpcomingProcess, AddressOf ProcessLocatorWaitingForUpcomingProcess
            RemoveHandler processLocator.ProcessLocated, AddressOf ProcessLocatedForward

            ' Prozess gefunden => Überwachung starten
            If Not processToMonitor Is Nothing Then
                ' Set before monitoring starts, so callers reading the property during the loop
                ' see the target.
                MonitoredProcessInfo_lp = processToMonitor
                Return MonitorProcess(processToMonitor, monitoringSettings)
            Else
                ' StartTime, EndTime and ExitCode keep their default values in this result.
                Dim result = New Results.ProcessMonitoringResults()
                result.EndType = ProcessEndType.NoProcessFound
                Return result
            End If

        End Function
#Region "Internal data"
        ' Liefert bei nicht laufendem Prozess NULL zurück.
        Private MonitoredProcessInfo_lp As Process
        ' Protokolliert den aktuellen Status all der Abortbedingungen, auf die wir schauen
        Private MonitorConditionsInfo_lp As New List(Of String)

#End Region 'Internal data

#End Region 'Methods

#Region "Internal Methods"

        Private Function MonitorProcess(processToMonitor As Process,
                                        monitoringSettings As Configuration.MonitoringSettings
                                       ) As Results.ProcessMonitoringResults
            ' One result object is filled by whichever end branch applies.
            Dim result As New Results.ProcessMonitoringResults

            Dim monitorFactory As IAbortConditionMonitorFactory = New AbortConditionMonitorFactory()
            ' Using disposes the monitor on every path, including the early Returns inside the
            ' block.
            Using monitor As IAbortConditionMonitor = monitorFactory.GetAbortConditionMonitor(processToMonitor, monitoringSettings.TerminationTriggerRules)
                ' Signalisieren, dass jetzt die gewählten Conditions geprüft werden
                AddHandler monitor.ProcessMonitoringStarted, AddressOf ProcessMonitoringStartedForward
                ' Signalisieren, dass jetzt die entsprechende Condition triggerte
                AddHandler monitor.AbortConditionMonitorTriggered, AddressOf AbortConditionMonitorTriggeredForward
                ' Momentanen Monitor-Status mitliefern
                MonitorConditionsInfo_lp = monitor.GetMonitorConditionsInfo()
                ' Started before the loop. The loop itself only polls AbortConditionTriggered.
                monitor.StartMonitoringAsync()

                '================================= begin überwachungscode  ============================
                '
                Dim lastMonitorConditionInfoLogged As DateTime = DateTime.MinValue
                ' Prozess + Abort-Condition-Monitore überwachen + aufpassen, ob user den ganzen Monitorkram abbrechen will
                Dim args As New ProcessMonitoringLoopEventArgs()
                ' The body runs at least once, so the loop event fires even if the process has
                ' already exited.
                Do
                    ' Infos über Monitor-Bedingungen jede Sekunde aktualisieren
                    If DateTime.Now > lastMonitorConditionInfoLogged.AddSeconds(1) Then
                        MonitorConditionsInfo_lp = monitor.GetMonitorConditionsInfo()
                        lastMonitorConditionInfoLogged = DateTime.Now
                    End If

                    ' This pause sets the poll rate. A handler that blocks delays exit detection
                    ' by as long as it blocks.
                    Thread.Sleep(10)
                    RaiseEvent ProcessMonitoringLoop(Me, args)
                Loop While Not processToMonitor.HasExited AndAlso
                           Not monitor.AbortConditionTriggered AndAlso
                           Not args.CancelMonitoring AndAlso
                           Not args.KillMonitoredProcess
                '================================= end überwachungscode  ============================

                Try
                    result.StartTime = processToMonitor.StartTime
                Catch ex As Exception
                    ' Kann sein, dass nicht lesbar; StartTime bleibt dann auf dem Vorgabewert
                End Try
                ' Exit is checked before the abort flag. A process that exits on its own while a
                ' condition triggers is reported as Normal, not Terminated.
                If processToMonitor.HasExited Then
                    result.EndType = ProcessEndType.Normal
                    Try
                        ' ExitCode can throw. The 0 reported then cannot be told apart from a real
                        ' exit code of 0.
                        result.ExitCode = processToMonitor.ExitCode
                    Catch ex As Exception
                        ' Kann sein, dass nicht lesbar
                        result.ExitCode = 0
                    End Try

                    Try
                        ' The fallback is the time the exit was noticed, which can be up to one
                        ' poll pass later than the real exit.
                        result.EndTime = processToMonitor.ExitTime
                    Catch ex As Exception
                        ' Kann sein, dass nicht lesbar
                        result.EndTime = DateTime.Now
                    End Try
                    Return result

                    ' Falls irgendeine Bedingung erfüllt: Prozess "auf brutale Weise" terminieren
                ElseIf monitor.AbortConditionTriggered OrElse args.KillMonitoredProcess Then

                    ' Raised before the kill, so handlers still see the live process.
                    RaiseEvent KillingProcess(Me,
                        New KillingProcessEventArgs(processToMonitor,
                                                    monitoringSettings.killChildProcesses,
                                                    monitoringSettings.simulateProcessTermination))

                    ' With simulation on, nothing is killed, but the result still says Terminated.
                    If Not monitoringSettings.simulateProcessTermination Then
                        If Not monitoringSettings.killChildProcesses Then
                            ProcessExtensions.KillAndDisposeProcess(processToMonitor)
                        Else
                            ProcessExtensions.KillProcessTree(processToMonitor)
                        End If
                    End If

                    result.EndType = ProcessEndType.Terminated
                    result.EndTime = DateTime.Now
                    ' When the kill came from KillMonitoredProcess and no condition triggered,
                    ' this is whatever the monitor reports without a trigger.
                    result.TerminateReason = monitor.AbortReason
                    Return result

                Else
                    ' Der Rest sind die Fälle, dass der User händisch den Abbruch angeordnet hat (cancelMonitoring)
                    result.EndType = ProcessEndType.StillRunning
                    ' MaxValue marks that there is no end time because the process was left
                    ' running.
                    result.EndTime = DateTime.MaxValue
                    result.TerminateReason = "none - process is still running"
                End If

            End Using
            ' Reached only by the cancel branch, after the monitor has been disposed.
            Return result
        End Function

        ' Leitet WaitingForUpcomingProcess des ProcessLocators als SearchingForProcess weiter
        Public Sub ProcessLocatorWaitingForUpcomingProcess(sender As Object, e As WaitingForUpcomingProcessEventArgs)
            ' The locator stays the sender. Only the wait time is passed on.
            RaiseEvent SearchingForProcess(sender, New SearchingForProcessEventArgs(e.WaitTime))
        End Sub

        ''' Leitet ProcessLocated des ProcessLocators weiter
        Public Sub ProcessLocatedForward(sender As Object, e As ProcessLocatedEventArgs)
            RaiseEvent ProcessLocated(sender, e)
        End Sub

        ''' Leitet ProcessMonitoringStarted des Abort-Condition-Monitors weiter
        Public Sub ProcessMonitoringStartedForward(sender As Object, e As ProcessMonitoringStartedEventArgs)
            ' The sender is replaced by this monitor, unlike the other forwards, which pass the
            ' original sender.
            RaiseEvent ProcessMonitoringStarted(Me, e)
        End Sub

        ''' Leitet AbortConditionMonitorTriggered weiter (ausgelöst, wenn eine Abort-Condition zutrifft)
        Public Sub AbortConditionMonitorTriggeredForward(sender As Object, e As AbortConditionMonitorTriggeredEventArgs)
            RaiseEvent AbortConditionMonitorTriggered(sender, e)
        End Sub


#End Region 'Internal Methods

    End Class

#End Region 'Classes

End Namespace
