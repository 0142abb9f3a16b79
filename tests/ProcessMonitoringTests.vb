Imports VALSALOR.Tools.ProcessMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.Configuration
Imports VALSALOR.Tools.ProcessMonitoring.Results

''' <summary>
''' Tests ProcessMonitor end to end with real child processes started through sh, sleep and true. It
''' also tests the single abort condition monitors, the result XML and FileMonitor on their own.
''' </summary>
Public Class ProcessMonitoringTests

    Private Shared Function Child(file As String, args As String) As Process
        ' UseShellExecute False starts the program directly, without the shell.
        Return Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False})
    End Function

    Private Shared Sub KillQuietly(p As Process)
        ' The process can exit between HasExited and Kill, so any exception is swallowed.
        Try
            If Not p.HasExited Then p.Kill()
        Catch
        End Try
    End Sub

    Private Shared Function ById(p As Process) As MonitoringSettings
        Dim s As New MonitoringSettings
        ' Only the id is set, so the monitor looks for exactly this process.
        s.ProcessSpecification.ProcessId = p.Id
        Return s
    End Function

    Private Shared Function TempDir() As String
        ' A GUID in the name gives each test its own directory.
        Dim d = Path.Combine(Path.GetTempPath(), "pmt_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub J01_WatchesAProcessToItsOwnEnd()
        ' sh sleeps one second and exits with 3, which the monitor should report as a normal end
        ' with exit code 3.
        Dim p = Child("sh", "-c ""sleep 1; exit 3""")
        Dim monitor As New ProcessMonitor
        Dim raised As New List(Of String)
        AddHandler monitor.ProcessLocated, Sub(s, e) raised.Add("located")
        AddHandler monitor.ProcessMonitoringStarted, Sub(s, e) raised.Add("started")
        ' The loop event is raised repeatedly, so it is recorded once to keep the order check
        ' simple.
        AddHandler monitor.ProcessMonitoringLoop, Sub(s, e) If Not raised.Contains("loop") Then raised.Add("loop")

        Dim result = monitor.Run(ById(p))

        Assert.Equal(ProcessEndType.Normal, result.EndType)
        Assert.Equal(3, result.ExitCode)
        Assert.True(result.StartTime < result.EndTime)
        ' Distinct keeps first appearances, so this checks that located came before started, and
        ' started before the first loop.
        Assert.Equal({"located", "started", "loop"}, raised.Distinct())
        Assert.Equal(p.Id, monitor.MonitoredProcessInfo.Id)
    End Sub

    <Fact>
    Public Sub J02_WaitsForAnUpcomingProcessByName()
        ' This sleep is already running before the monitor starts. The test expects it to be
        ' passed over and left alive.
        Dim before = Child("sleep", "30")
        Dim upcoming As Process = Nothing
        Try
            Dim settings As New MonitoringSettings
            settings.ProcessSpecification.ProcessName = "sleep"
            ' The wait of three seconds is what SearchingForProcess reports as WaitTime.
            settings.ProcessSpecification.waitForProcess = TimeSpan.FromSeconds(3)
            ' A 1 ms runtime limit ends the watch right after the process is found.
            settings.TerminationTriggerRules.runtimeLimit = TimeSpan.FromMilliseconds(1)
            Dim monitor As New ProcessMonitor
            Dim waited As TimeSpan = TimeSpan.Zero
            AddHandler monitor.SearchingForProcess, Sub(s, e)
                                                        waited = e.WaitTime
                                                        ' This sleep starts only once the search has begun.
                                                        ' The test expects the monitor to pick it and not
                                                        ' the older one.
                                                        upcoming = Child("sleep", "29")
                                                    End Sub
            monitor.Run(settings)

            Assert.Equal(TimeSpan.FromSeconds(3), waited)
            Assert.Equal(upcoming.Id, monitor.MonitoredProcessInfo.Id)
            Assert.False(before.HasExited)

            Dim none As New MonitoringSettings
            none.ProcessSpecification.ProcessName = "no_such_process_" & Guid.NewGuid().ToString("N")
            ' A name no process has, and settings naming no process at all, both end as
            ' NoProcessFound.
            Assert.Equal(ProcessEndType.NoProcessFound, New ProcessMonitor().Run(none).EndType)
            Assert.Equal(ProcessEndType.NoProcessFound, New ProcessMonitor().Run(New MonitoringSettings).EndType)
        Finally
            KillQuietly(before)
            If upcoming IsNot Nothing Then KillQuietly(upcoming)
        End Try
    End Sub

    <Fact>
    Public Sub J02_AnExitedProcessGivesTheEmptyNameAndId()
        ' true exits at once. Once it has exited, GetProcessNameAndId returns the default, empty
        ' ProcessNameAndId.
        Dim p = Child("true", "")
        p.WaitForExit()
        Assert.Equal(New ProcessExtensions.ProcessNameAndId, ProcessExtensions.GetProcessNameAndId(p))
    End Sub

    <Fact>
    Public Sub J03_RuntimeLimitKillsOrSimulates()
        Dim p = Child("sleep", "30")
        Dim settings = ById(p)
        settings.TerminationTriggerRules.runtimeLimit = TimeSpan.FromSeconds(1)
        ' killChildProcesses shows up as IncludingChildProcesses in the KillingProcess event.
        settings.killChildProcesses = True
        Dim monitor As New ProcessMonitor
        Dim killing As KillingProcessEventArgs = Nothing
        AddHandler monitor.KillingProcess, Sub(s, e) killing = e

        Dim result = monitor.Run(settings)

        Assert.Equal(ProcessEndType.Terminated, result.EndType)
        ' The reason gives the limit as a number of seconds.
        Assert.Matches("^runtime limit of \d+ seconds reached$", result.TerminateReason)
        Assert.True(p.WaitForExit(5000))
        ' KillProcessTree is called on a process that has already exited and is expected not to
        ' throw.
        ProcessExtensions.KillProcessTree(p)
        Assert.True(killing.IncludingChildProcesses)
        Assert.False(killing.SimulateKilling)

        Dim alive = Child("sleep", "30")
        Try
            Dim simulated = ById(alive)
            simulated.TerminationTriggerRules.runtimeLimit = TimeSpan.FromSeconds(1)
            ' With simulation the result is still Terminated, but the process is left running.
            simulated.simulateProcessTermination = True
            Assert.Equal(ProcessEndType.Terminated, New ProcessMonitor().Run(simulated).EndType)
            Assert.False(alive.HasExited)
        Finally
            KillQuietly(alive)
        End Try
    End Sub

    <Fact>
    Public Sub J04_MemoryRuleTerminates()
        Dim p = Child("sleep", "30")
        Try
            Dim settings = ById(p)
            With settings.TerminationTriggerRules.MemoryUsage.LowMb
                ' A sleep uses far less than 100000 MB, so the low memory rule holds from the
                ' first sample. It ends the watch once its 300 ms timespan has passed.
                .units = 100000
                .timespan = TimeSpan.FromMilliseconds(300)
                .averagingTimespan = TimeSpan.FromMilliseconds(200)
            End With
            Dim result = New ProcessMonitor().Run(settings)
            Assert.Equal(ProcessEndType.Terminated, result.EndType)
            Assert.StartsWith("process memory usage was lower then 100000MB for more then ", result.TerminateReason)
        Finally
            KillQuietly(p)
        End Try
    End Sub

    ''' A state provider that returns the values the test chooses, for rules the host cannot measure.
    Private Class ChosenState
        Implements IProcessStateProvider
        ''' <summary>
        ''' Cpu is called on every GetCpuUsagePercent, so a lambda can change the value from one
        ''' sample to the next.
        ''' </summary>
        Public Cpu As Func(Of Double)
        ''' <summary>
        ''' Responding is True by default, so a ChosenState without settings reports a responding
        ''' GUI.
        ''' </summary>
        Public Responding As Boolean = True
        Public Sub Initialize(process As Process, processUsesNCores As Integer) Implements IProcessStateProvider.Initialize
        End Sub
        Public Sub Run() Implements IProcessStateProvider.Run
        End Sub
        Public Function GetCpuUsagePercent() As Double Implements IProcessStateProvider.GetCpuUsagePercent
            Return Cpu()
        End Function
        Public Function GetProcessThreads() As IEnumerable(Of ProcessThread) Implements IProcessStateProvider.GetProcessThreads
            Return New ProcessThread() {}
        End Function
        Public Function GetTotalMemoryUsageMb(averageTimespan As TimeSpan) As Double Implements IProcessStateProvider.GetTotalMemoryUsageMb
            Return 0
        End Function
        Public Function GetPrivateMemoryUsageMb(averageTimespan As TimeSpan) As Double Implements IProcessStateProvider.GetPrivateMemoryUsageMb
            Return 0
        End Function
        Public ReadOnly Property GuiIsResponding As Boolean Implements IProcessStateProvider.GuiIsResponding
            Get
                Return Responding
            End Get
        End Property
        Public ReadOnly Property HasExited As Boolean Implements IProcessStateProvider.HasExited
            Get
                ' HasExited stays False, so the monitors keep sampling for the whole test.
                Return False
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' Runs a monitor for up to a second and tells whether it triggered.
    Private Shared Function Triggers(monitor As IAbortConditionMonitor) As Boolean
        ' Using disposes the monitor when the result is returned.
        Using monitor
            monitor.StartMonitoringAsync()
            ' The loop polls every 10 ms for up to one second and stops as soon as the monitor
            ' triggers.
            Dim until = DateTime.Now.AddSeconds(1)
            While DateTime.Now < until AndAlso Not monitor.AbortConditionTriggered
                Threading.Thread.Sleep(10)
            End While
            Return monitor.AbortConditionTriggered
        End Using
    End Function

    Private Shared Function Cpu(mode As CpuUsageAbsoluteAbortConditionMonitor.MeasureMode, percent As Double, values As Func(Of Double)) As CpuUsageAbsoluteAbortConditionMonitor
        ' The two spans are 200 ms and 10 ms. The restart case in
        ' J05_CpuRulesRestartWhenTheConditionBreaks, with 500 ms first, is still untriggered 200
        ' ms after a restart, so the first span is how long the condition must hold.
        Return New CpuUsageAbsoluteAbortConditionMonitor(New ChosenState With {.Cpu = values}, mode, percent, TimeSpan.FromMilliseconds(200), TimeSpan.FromMilliseconds(10))
    End Function

    <Fact>
    Public Sub J05_CpuRulesTriggerAfterTheirTimespan()
        ' A constant 2% is below 10% at every sample, so the rule triggers.
        Dim low = Cpu(CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.lowerThen, 10, Function() 2)
        Assert.True(Triggers(low))
        Assert.StartsWith("process cpu usage was lower then 10%", low.AbortReason)

        Dim high = Cpu(CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.higherThen, 50, Function() 90)
        Assert.True(Triggers(high))
        Assert.StartsWith("process cpu usage was higher then 50%", high.AbortReason)
        ' A constant 90% never exceeds 95%, and this monitor, never started, reports none.
        Assert.Equal("none", Cpu(CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.higherThen, 95, Function() 90).AbortReason)
    End Sub

    <Fact>
    Public Sub J05_CpuRuleWithUnsetCoresWatchesTheOwnProcess()
        Dim busy = True
        Dim burner As New Threading.Thread(Sub()
                                               ' Volatile.Read makes the loop see the write of
                                               ' False in the Finally block.
                                               While Threading.Volatile.Read(busy)
                                               End While
                                           End Sub)
        burner.Start()
        Try
            ' The test process watches itself with simulated termination, so the rule firing does
            ' not kill the test run.
            Dim settings = ById(Process.GetCurrentProcess())
            settings.simulateProcessTermination = True
            ' The 10 s limit bounds the run if the CPU rule does not fire, and the reason check
            ' below tells the two outcomes apart.
            settings.TerminationTriggerRules.runtimeLimit = TimeSpan.FromSeconds(10)
            With settings.TerminationTriggerRules.CpuUsage.HighPercent
                ' With 8 cores, 100 \ 8 \ 3 = 4, a third of one core's 12 percent share, so one
                ' spinning thread exceeds it.
                .units = 100 \ Environment.ProcessorCount \ 3
                .timespan = TimeSpan.FromMilliseconds(500)
                .averagingTimespan = TimeSpan.FromMilliseconds(300)
            End With
            Dim result = New ProcessMonitor().Run(settings)
            Assert.Equal(ProcessEndType.Terminated, result.EndType)
            Assert.StartsWith("process cpu usage was higher then ", result.TerminateReason)
        Finally
            busy = False
            burner.Join()
        End Try
    End Sub

    <Fact>
    Public Sub J05_CpuRulesRestartWhenTheConditionBreaks()
        Dim n = 0
        Dim flapping = Cpu(CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.lowerThen, 10, Function()
                                                                                             ' n counts samples. Every fifth sample returns 50,
                                                                                             ' which breaks the lower-than-10 condition and
                                                                                             ' restarts its time count, so the test expects the
                                                                                             ' condition never to hold long enough to trigger.
                                                                                             n += 1
                                                                                             Return If(n Mod 5 = 0, 50, 2)
                                                                                         End Function)
        Assert.False(Triggers(flapping))

        ' The first value sets the window's base; once a value leaves the band, the next one is the new base.
        Dim m = 0
        Dim shifted = Cpu(CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.percentWindow, 5, Function()
                                                                                               m += 1
                                                                                               ' The first sample, 40, sets a band of 35 to 45. The
                                                                                               ' second, 60, lies outside it and becomes the new
                                                                                               ' base with a band of 55 to 65, which every later 60
                                                                                               ' stays inside.
                                                                                               Return If(m = 1, 40, 60)
                                                                                           End Function)
        Assert.True(Triggers(shifted))
        Assert.StartsWith("process cpu usage was within a static percentage window of +/- 5%", shifted.AbortReason)

        ' Started again while the condition still holds, the monitor counts its time span anew.
        Using restarted = New CpuUsageAbsoluteAbortConditionMonitor(New ChosenState With {.Cpu = Function() 2}, CpuUsageAbsoluteAbortConditionMonitor.MeasureMode.lowerThen, 10, TimeSpan.FromMilliseconds(500), TimeSpan.FromMilliseconds(10))
            Assert.True(Triggers(restarted))
            restarted.StartMonitoringAsync()
            Threading.Thread.Sleep(200)
            ' 200 ms after the restart is short of the 500 ms span, so the monitor has not
            ' triggered again.
            Assert.False(restarted.AbortConditionTriggered)
        End Using
    End Sub

    <Fact>
    Public Sub J07_NoRespondingGuiTriggersOnlyWhileNotResponding()
        Dim state As New ChosenState With {.Responding = False}
        Dim hung As New NoRespondingGuiAbortConditionMonitor(state, TimeSpan.FromMilliseconds(200), TimeSpan.FromMilliseconds(10))
        ' A GUI that never responds triggers once the 200 ms span has passed.
        Assert.True(Triggers(hung))
        Assert.StartsWith("process GUI did not respond for ", hung.AbortReason)

        ' The default Responding True keeps this monitor from triggering within the second.
        Dim fine As New NoRespondingGuiAbortConditionMonitor(New ChosenState, TimeSpan.FromMilliseconds(200), TimeSpan.FromMilliseconds(10))
        Assert.False(Triggers(fine))
    End Sub

    <Fact>
    Public Sub J08_FileLastWriteRuleTerminatesWhenNothingIsWritten()
        Dim dir = TempDir()
        ' This file exists before the watch starts, and IncludingExistingFiles makes it part of
        ' the watch.
        File.WriteAllText(Path.Combine(dir, "a.log"), "x")
        Dim p = Child("sleep", "30")
        Try
            Dim settings = ById(p)
            With settings.TerminationTriggerRules.FileMonitoring
                .IncludingExistingFiles = True
                .LastModifiedDateChanges.SetPathWithFileMask(Path.Combine(dir, "*.log"))
                ' If no *.log is written for one second, the rule ends the watch and names the
                ' span in the reason.
                .LastModifiedDateChanges.TriggerData = TimeSpan.FromSeconds(1)
            End With
            Dim result = New ProcessMonitor().Run(settings)
            Assert.Equal(ProcessEndType.Terminated, result.EndType)
            Assert.Equal("none of the monitored files was written to within 1 sec.", result.TerminateReason)
        Finally
            KillQuietly(p)
        End Try
    End Sub

    <Fact>
    Public Sub J09_FileContentRuleTerminatesOnAString()
        Dim dir = TempDir()
        Dim logFile = Path.Combine(dir, "new.log")
        Dim p = Child("sleep", "30")
        Try
            Dim settings = ById(p)
            With settings.TerminationTriggerRules.FileMonitoring
                .ContainingText.SetPathWithFileMask(Path.Combine(dir, "*.log"))
                ' Any of the strings can trigger, and the reason names the file and the string
                ' found.
                .ContainingText.TriggerData = {"FATAL", "PANIC"}
            End With
            Dim monitor As New ProcessMonitor
            Dim written = False
            AddHandler monitor.ProcessMonitoringLoop, Sub(s, e)
                                                          ' The log is written once, from the first loop
                                                          ' event, so it appears only after monitoring has
                                                          ' started.
                                                          If Not written Then File.WriteAllText(logFile, "line 1" & vbLf & "a FATAL error" & vbLf)
                                                          written = True
                                                      End Sub
            Dim result = monitor.Run(settings)
            Assert.Equal(ProcessEndType.Terminated, result.EndType)
            Assert.Equal("file " & logFile & " contains the string ""FATAL""", result.TerminateReason)
        Finally
            KillQuietly(p)
        End Try
    End Sub

    <Fact>
    Public Sub J09_FileContentRuleSearchesTheRewrittenTextAndCanBeStartedAgain()
        Dim dir = TempDir()
        ' a.log first holds "line FA" and is then rewritten to "TAL". The test expects only the
        ' new text to be searched, so FATAL is not found by joining the two.
        File.WriteAllText(Path.Combine(dir, "a.log"), "line FA")
        Using monitor As New FileContentAbortConditionMonitor(New DirectoryInfo(dir), "*.log", True, {"FATAL"})
            monitor.StartMonitoringAsync()
            Threading.Thread.Sleep(300)
            File.WriteAllText(Path.Combine(dir, "a.log"), "TAL")
            Threading.Thread.Sleep(1500)
            Assert.False(monitor.AbortConditionTriggered)

            ' b.log is written while the monitor is stopped, and the restarted monitor is expected
            ' to find FATAL in it within three seconds.
            monitor.StopMonitoring()
            File.WriteAllText(Path.Combine(dir, "b.log"), "FATAL")
            monitor.StartMonitoringAsync()
            Dim until = DateTime.Now.AddSeconds(3)
            While DateTime.Now < until AndAlso Not monitor.AbortConditionTriggered
                Threading.Thread.Sleep(10)
            End While
            Assert.True(monitor.AbortConditionTriggered)
        End Using
    End Sub

    <Fact>
    Public Sub J10_CallerCancelsOrKills()
        Dim p = Child("sleep", "30")
        Try
            Dim monitor As New ProcessMonitor
            ' Cancelling from the loop event leaves the process running. The result is
            ' StillRunning, with an EndTime of DateTime.MaxValue and a reason saying so.
            AddHandler monitor.ProcessMonitoringLoop, Sub(s, e) e.CancelMonitoring = True
            Dim result = monitor.Run(ById(p))
            Assert.Equal(ProcessEndType.StillRunning, result.EndType)
            Assert.Equal(DateTime.MaxValue, result.EndTime)
            Assert.Equal("none - process is still running", result.TerminateReason)
            Assert.False(p.HasExited)

            Dim killer As New ProcessMonitor
            ' Setting KillMonitoredProcess instead ends the process and gives Terminated.
            AddHandler killer.ProcessMonitoringLoop, Sub(s, e) e.KillMonitoredProcess = True
            Assert.Equal(ProcessEndType.Terminated, killer.Run(ById(p)).EndType)
            Assert.True(p.WaitForExit(5000))
        Finally
            KillQuietly(p)
        End Try
    End Sub

    <Fact>
    Public Sub J11_ConditionReportHasALinePerEnabledRule()
        Dim p = Child("sleep", "30")
        Try
            Dim settings = ById(p)
            settings.TerminationTriggerRules.runtimeLimit = TimeSpan.FromSeconds(1)
            settings.TerminationTriggerRules.MemoryUsage.HighMb.units = 100000
            ' The high memory rule has no timespan set, which the report shows as max. 0 Seconds.
            ' No line appears for any rule left unset.
            settings.TerminationTriggerRules.MemoryUsage.HighMb.averagingTimespan = TimeSpan.FromMilliseconds(100)
            Dim monitor As New ProcessMonitor
            monitor.Run(settings)
            Assert.Equal({" - Runtime Limit.....: process is active  max. 1 Seconds",
                          " - Memory Usage......: totalWorkingSet higherThen 100000MB  max. 0 Seconds"}, monitor.MonitorConditionsInfo)
        Finally
            KillQuietly(p)
        End Try
    End Sub

    <Fact>
    Public Sub J11_FileRuleReportCanBeReadWhileFilesAppear()
        Dim dir = TempDir()
        Using monitor As New FileLastWriteTimeAbortConditionMonitor(New DirectoryInfo(dir), "*.log", True, TimeSpan.FromHours(1))
            ' The one hour span keeps the rule from triggering while 3000 files appear.
            monitor.StartMonitoringAsync()
            For i = 1 To 3000
                File.WriteAllText(Path.Combine(dir, i & ".log"), "")
            Next
            Dim until = DateTime.Now.AddSeconds(20)
            ' Four readers call GetMonitorConditionsInfo while the list grows and spin until it
            ' has 3003 lines. Reading during the growth must not throw, and the count must be
            ' reached within 20 s.
            Threading.Tasks.Parallel.For(0, 4, Sub(reader)
                                                   While monitor.GetMonitorConditionsInfo().Count < 3003 AndAlso DateTime.Now < until
                                                   End While
                                               End Sub)
            Assert.True(DateTime.Now < until)
        End Using
    End Sub

    <Fact>
    Public Sub J12_ResultsRoundTripThroughXml()
        Dim dir = TempDir()
        Dim xmlFile = Path.Combine(dir, "r.xml")
        ' FromValues of 1 and 3 gives an average of 2, which is checked after the round trip.
        Dim original As New ProcessMonitoringResults(ProcessEndType.Terminated, 5, "why", #1/2/2026 3:04:05 AM#, #1/2/2026 4:00:00 AM#, MinMaxAverage.FromValues({1.0, 3.0}), Nothing)
        original.ToFile(xmlFile)
        Dim back = ProcessMonitoringResults.FromFile(xmlFile)
        Assert.Equal(original.EndType, back.EndType)
        Assert.Equal(5, back.ExitCode)
        Assert.Equal("why", back.TerminateReason)
        Assert.Equal(original.StartTime, back.StartTime)
        Assert.Equal(original.EndTime, back.EndTime)
        Assert.Equal(2.0, back.CpuUsagePercent.Average)

        ' A missing file and a file that is not XML both give Nothing instead of an exception.
        Assert.Null(ProcessMonitoringResults.FromFile(Path.Combine(dir, "missing.xml")))
        File.WriteAllText(Path.Combine(dir, "broken.xml"), "not xml")
        Assert.Null(ProcessMonitoringResults.FromFile(Path.Combine(dir, "broken.xml")))

        Dim mma = MinMaxAverage.FromValues({2.0, 4.0, 9.0})
        ' For 2, 4 and 9 the min is 2, the max is 9 and the average is 15 / 3 = 5.
        Assert.Equal({2.0, 9.0, 5.0}, {mma.Min, mma.Max, mma.Average})
    End Sub

    Private Shared Function WaitFor(events As List(Of FileMonitoringEventArgs), kind As FileMonitoringEventKind) As Boolean
        Dim until = DateTime.Now.AddSeconds(10)
        While DateTime.Now < until
            ' Events may arrive from another thread, so the list is read under the same lock the
            ' handler in Watch takes.
            SyncLock events
                If events.Any(Function(e) e.EventKind = kind) Then Return True
            End SyncLock
            Threading.Thread.Sleep(20)
        End While
        Return False
    End Function

    Private Shared Function Lines(events As List(Of FileMonitoringEventArgs)) As String()
        SyncLock events
            ' Returns the AddedLines of every NewContent event, flattened in arrival order.
            Return events.Where(Function(e) e.EventKind = FileMonitoringEventKind.NewContent).SelectMany(Function(e) e.AddedLines).ToArray()
        End SyncLock
    End Function

    Private Shared Function Watch(path As String, events As List(Of FileMonitoringEventArgs)) As FileMonitor
        Dim fm As New FileMonitor(path)
        AddHandler fm.FileMonitoringEvent, Sub(s, e)
                                               ' Each event is added under the list's lock, which
                                               ' WaitFor and Lines also take.
                                               SyncLock events
                                                   events.Add(e)
                                               End SyncLock
                                           End Sub
        Return fm
    End Function

    <Fact>
    Public Sub J13_TailsAppendedLinesOnly()
        Dim logFile = Path.Combine(TempDir(), "app.log")
        File.WriteAllText(logFile, "old" & vbLf)
        Dim events As New List(Of FileMonitoringEventArgs)
        Using fm = Watch(logFile, events)
            ' The existing line old is expected not to be reported; only what is appended after
            ' the start is.
            fm.StartMonitoring(False, 1)
            ' CRLF and LF both end a line, and the line ends are not part of the reported lines.
            File.AppendAllText(logFile, "new 1" & vbCrLf & "new 2" & vbLf)
            Assert.True(WaitFor(events, FileMonitoringEventKind.NewContent))
            ' The pause lets any further event arrive before the exact list is compared.
            Threading.Thread.Sleep(200)
            Assert.Equal({"new 1", "new 2"}, Lines(events))

            ' A file cut to a shorter text is tailed again from its start.
            File.WriteAllText(logFile, "cut" & vbLf)
            Dim until = DateTime.Now.AddSeconds(5)
            While Lines(events).Length < 3 AndAlso DateTime.Now < until
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal({"new 1", "new 2", "cut"}, Lines(events))
        End Using
    End Sub

    <Fact>
    Public Sub J13_WaitsForAFileThenStopsWhenItIsDeleted()
        Dim dir = TempDir()
        Dim events As New List(Of FileMonitoringEventArgs)
        Dim fm = Watch(Path.Combine(dir, "app*.log"), events)
        fm.StartMonitoring()
        ' WaitingForFile is already the first event when StartMonitoring returns, while no file
        ' matches app*.log.
        Assert.Equal(FileMonitoringEventKind.WaitingForFile, events(0).EventKind)

        Dim logFile = Path.Combine(dir, "app1.log")
        File.WriteAllText(logFile, "first" & vbLf)
        ' Once a matching file appears, monitoring starts, and its first line, written with the
        ' file, is reported as well.
        Assert.True(WaitFor(events, FileMonitoringEventKind.MonitoringStarted))
        File.AppendAllText(logFile, "second" & vbLf)
        Dim until = DateTime.Now.AddSeconds(10)
        While Lines(events).Length < 2 AndAlso DateTime.Now < until
            Threading.Thread.Sleep(20)
        End While
        Assert.Equal({"first", "second"}, Lines(events))

        File.Delete(logFile)
        ' Deleting the file raises a Failure with the message "The file was deleted." and stops
        ' the monitoring.
        Assert.True(WaitFor(events, FileMonitoringEventKind.MonitoringStopped))
        SyncLock events
            Assert.Contains(events, Function(e) e.EventKind = FileMonitoringEventKind.Failure AndAlso e.FailureMessage = "The file was deleted.")
        End SyncLock
        Dim count = events.Count
        ' Dispose after the stop raises no further event.
        fm.Dispose()
        Assert.Equal(count, events.Count)

        Dim empty As New List(Of FileMonitoringEventArgs)
        ' An empty path raises exactly one event, a Failure, before StartMonitoring returns.
        Watch("", empty).StartMonitoring()
        Assert.Equal(FileMonitoringEventKind.Failure, empty.Single().EventKind)
    End Sub

End Class
