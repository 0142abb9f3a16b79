Imports VALSALOR.Tools.ProcessMonitoring
Imports NLog

Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation
    ''' <summary>
    ''' Returns the first match in GetProcesses order. That order is not defined, so when several
    ''' processes match, which one is returned is not fixed.
    ''' </summary>
    Public Class ProcessLocator
        Implements IProcessLocator

#Region "Constructors"

        ''' Konstruktor
        Public Sub New()

        End Sub

#End Region 'Constructors

#Region "Methods"

        ''' Findet den Prozess für die per processSpecification angegebenen Regeln
        ''' <param name="processSpecification">Regeln, die auf den Process zutreffen müssen</param>
        ''' -> Process zu den Regeln, der gefunden wurde.
        ''' (Nothing, wenn keiner zutrifft zu den Regeln!)
        Public Function FindProcess(processSpecification As IProcessSpecification) As Process Implements IProcessLocator.FindProcess
            ' Stays Nothing when nothing matches. No event is raised then.
            Dim result As Process = Nothing

            ' Alle Prozesse abklappern, ob wer passt...
            For Each checkProcess As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
                ' Passt zu den gewünschten Process-Regeln?
                If processSpecification.Matches(checkProcess) Then
                    result = checkProcess
                    Exit For
                End If
            Next

            ' Passender Prozess wurde gefunden? Dann ProcessLocated feuern.
            If result IsNot Nothing Then
                ' log-info
                log.Debug("found Process {0}:{1} by specification {2}", result.ProcessName, result.Id, processSpecification)
                ' Raised on the caller's thread after the scan.
                RaiseEvent ProcessLocated(Me, New ProcessLocatedEventArgs(result))
            Else
                log.Debug("no process found matching specification {0}", processSpecification)
            End If

            Return result
        End Function

        ' encapsulates waiting for process
        ' Löst WaitingForUpcomingProcess aus, bevor auf den Prozess gewartet wird
        Public Function FindProcess(processSpecification As IProcessSpecification, waitForProcess As TimeSpan) As Process Implements IProcessLocator.FindProcess
            ' Resultvariable
            Dim result_v As Process = Nothing
            ' Prozesse, die bei der Suche ausgeschlossen werden
            Dim currentProcessNamesAndIds As IList(Of ProcessExtensions.ProcessNameAndId) = ProcessExtensions.GetProcessNamesAndIds(System.Diagnostics.Process.GetProcesses())
            ' Beginn der Suche melden
            RaiseEvent WaitingForUpcomingProcess(Me, New WaitingForUpcomingProcessEventArgs(waitForProcess))

            ' The deadline uses the wall clock. A 5 s wait started at time t keeps scanning until
            ' a pass ends after t+5 s.
            Dim searchStartTime = DateTime.Now
            Dim searchEndTime = searchStartTime.Add(waitForProcess)
            ' The condition is tested after the pass, so at least one full scan runs even for a
            ' zero or negative wait.
            Do
                ' Alle Prozesse abklappern, ob wer passt...
                For Each checkProcess In System.Diagnostics.Process.GetProcesses()
                    If Not currentProcessNamesAndIds.Contains(ProcessExtensions.GetProcessNameAndId(checkProcess)) Then
                        ' Passt zu den gewünschten Process-Regeln?
                        If processSpecification.Matches(checkProcess) Then
                            result_v = checkProcess
                            ' Exit Do leaves both loops and skips the pause.
                            Exit Do
                        End If
                    End If
                Next
                ' Prozess nicht ausfindig gemacht: 10 Millisekunden warten
                Threading.Thread.Sleep(10)
            Loop While DateTime.Now <= searchEndTime

            ' Passender Prozess wurde gefunden? Dann ProcessLocated feuern.
            If Not result_v Is Nothing Then
                ' Log-Info
                log.Debug("found Process {0}:{1} by specification {2} after waiting {3}ms for it", result_v.ProcessName, result_v.Id, processSpecification, DateTime.Now.Subtract(searchStartTime).TotalMilliseconds)
                RaiseEvent ProcessLocated(Me, New ProcessLocatedEventArgs(result_v))
            Else
                ' Logs the requested wait, not the time actually spent.
                log.Debug("no process found matching specification {0} while waiting {1}ms for it", processSpecification, waitForProcess.TotalMilliseconds)
            End If

            Return result_v
        End Function

#End Region 'Methods

        ' Wenn bei der Prozess-Suche nach dem Zielprozess von der Kodierung aus ein warten-auf-upcoming-Process befohlen wurde,
        ' wird dieses Ereignis ausgelöst
        Public Event WaitingForUpcomingProcess(sender As Object, e As WaitingForUpcomingProcessEventArgs) Implements IProcessLocator.WaitingForUpcomingProcess
        Public Event ProcessLocated(Sender As Object, e As ProcessLocatedEventArgs) Implements IProcessLocator.ProcessLocated

#Region "Fields"
        Private Shared ReadOnly log As NLog.Logger = LogManager.GetCurrentClassLogger()

#End Region 'Fields
    End Class

End Namespace
