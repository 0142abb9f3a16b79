Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation
    ''' <summary>
    ''' Finds one running process by specification. Returns Nothing when none matches.
    ''' </summary>
    Public Interface IProcessLocator
#Region "Methods"

        ''' Findet den Prozess für die per processSpecification angegebenen Regeln
        Function FindProcess(processSpecification As IProcessSpecification) As Process

        ''' Findet den Prozess für die per processSpecification angegebenen Regeln, wartet dazu bis zu waitForProcess
        Function FindProcess(processSpecification As IProcessSpecification, waitForProcess As TimeSpan) As Process

#End Region 'Methods

        ' Wenn bei der Prozess-Suche nach dem Zielprozess von der Kodierung aus ein warten-auf-upcoming-Process befohlen wurde,
        ' wird dieses Ereignis ausgelöst
        Event WaitingForUpcomingProcess(sender As Object, e As WaitingForUpcomingProcessEventArgs)
        ''' <summary>
        ''' Raised only when a process was found, not on a failed search.
        ''' </summary>
        Event ProcessLocated(sender As Object, e As ProcessLocatedEventArgs)
    End Interface
End Namespace
