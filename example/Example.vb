Imports VALSALOR.Tools.CLA
Imports VALSALOR.Tools.CLA.Tools
Imports VALSALOR.Tools.ProcessMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.Configuration

''' Watches one process with a runtime limit and writes how it ended to an XML file.
Module Example

    ''' <summary>
    ''' The literal \n in the intro becomes a line break in the generated help, as
    ''' J15_HelpAndEchoTexts expects for its own intro.
    ''' </summary>
    <HelpIntroduction("Example", "Watches a process by name or id, ends it after the runtime limit\nand writes the result to an XML file.")>
    Public Class Arguments
        ''' <summary>
        ''' Param takes three arguments: the value the property gets when its option is missing, the
        ''' example value shown in the help, and the description. J14 shows a preset value being
        ''' replaced by that first argument.
        ''' </summary>
        <Param("", "sleep", "Name of the process to watch")> Public Property ProcessName As String
        <Param(-1, "1234", "Id of the process to watch (instead of the name)")> Public Property ProcessId As Integer
        <Param(0, "3", "Seconds the process may run; 0 for no limit")> Public Property RuntimeLimitSeconds As Integer
        <Param(False, "", "Also kill the child processes")> Public Property KillChildren As Boolean
        <Param(False, "", "Only report the termination, leave the process running")> Public Property Simulate As Boolean
        <Param("result.xml", "result.xml", "File the results are written to")> Public Property ResultFile As String
    End Class

    Sub Main(args As String())
        Dim parsed As Object = New Arguments
        ' ApplCLAs_Parse fills the object passed by reference, which is why it is held as Object.
        ' When it returns False, as for an unknown option or a loose value, the generated help is
        ' printed and nothing is monitored.
        If Not Tools.ApplCLAs_Parse(New ObjectModel.ReadOnlyCollection(Of String)(args), parsed) Then
            Console.WriteLine(Tools.HelpAutoDocu_Get(parsed))
            Return
        End If
        Dim a = DirectCast(parsed, Arguments)

        Dim settings As New MonitoringSettings With {.killChildProcesses = a.KillChildren, .simulateProcessTermination = a.Simulate}
        settings.ProcessSpecification.ProcessName = a.ProcessName
        settings.ProcessSpecification.ProcessId = a.ProcessId
        ' A limit of 0 or less leaves runtimeLimit unset.
        If a.RuntimeLimitSeconds > 0 Then settings.TerminationTriggerRules.runtimeLimit = TimeSpan.FromSeconds(a.RuntimeLimitSeconds)

        Dim monitor As New ProcessMonitor
        AddHandler monitor.SearchingForProcess, Sub(s, e) Console.WriteLine("Searching for the process, waiting up to {0}", e.WaitTime)
        AddHandler monitor.ProcessLocated, Sub(s, e) Console.WriteLine("Process located")
        ' MonitorConditionsInfo holds one line per enabled rule, as J11 shows, so printing it at
        ' the start lists what will end the process.
        AddHandler monitor.ProcessMonitoringStarted, Sub(s, e) monitor.MonitorConditionsInfo.ForEach(AddressOf Console.WriteLine)
        AddHandler monitor.KillingProcess, Sub(s, e) Console.WriteLine("Killing process {0} (children: {1}, simulated: {2})", e.Process.Id, e.IncludingChildProcesses, e.SimulateKilling)

        ' Run returns a result whose EndType tells how the watch ended, such as Normal, Terminated
        ' or NoProcessFound.
        Dim result = monitor.Run(settings)
        Console.WriteLine("EndType........: {0}", result.EndType)
        Console.WriteLine("ExitCode.......: {0}", result.ExitCode)
        Console.WriteLine("TerminateReason: {0}", result.TerminateReason)
        Console.WriteLine("StartTime......: {0}", result.StartTime)
        Console.WriteLine("EndTime........: {0}", result.EndTime)
        ' The XML written here can be read back with ProcessMonitoringResults.FromFile.
        result.ToFile(a.ResultFile)
        Console.WriteLine("Results written to {0}", a.ResultFile)
    End Sub

End Module
