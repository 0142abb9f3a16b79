Imports VALSALOR.Tools.CLA
Imports VALSALOR.Tools.CLA.Tools

''' <summary>
''' Tests the attribute-driven command line parser and its help texts, and TimeScheduler_cls, which
''' checks bracketed schedule strings against a compare time.
''' </summary>
Public Class CommandLineAndSchedulerTests

    <HelpIntroduction("Usage", "First line\nSecond line")>
    Public Class Arguments
        <Param(1, "5", "How many")> Public Property Count As Integer
        <Param(2L, "7", "Big")> Public Property Big As Long
        <Param(0.5, "1.5", "Ratio\nof things")> Public Property Ratio As Double
        ''' <summary>
        ''' #user# in a value is replaced by the value of the -user option.
        ''' </summary>
        <Param("out.txt", "C:\#user#\x", "Output")> Public Property Out As String
        <Param("nobody", "bob", "User")> Public Property User As String
        ''' <summary>
        ''' A Boolean option takes no value: its presence alone sets True.
        ''' </summary>
        <Param(False, "", "Talk more")> Public Property Verbose As Boolean
    End Class

    Private Shared Function Args(ParamArray values As String()) As ObjectModel.ReadOnlyCollection(Of String)
        Return New ObjectModel.ReadOnlyCollection(Of String)(values)
    End Function

    <Fact>
    Public Sub J14_ParsesArgumentsIntoTheParameterClass()
        ' Big is preset to 99 but not given, so the parse must set it back to the attribute
        ' default 2.
        Dim a As Object = New Arguments With {.Big = 99}
        ' Option names match properties without regard to case. The order of options is free:
        ' -user comes after the -out value that uses #user#.
        Assert.True(Tools.ApplCLAs_Parse(Args("-count", "5", "-verbose", "-out", "C:\#user#\x", "-user", "bob", "-ratio", "2.5"), a))
        Dim p = DirectCast(a, Arguments)
        Assert.Equal(5, p.Count)
        Assert.True(p.Verbose)
        Assert.Equal("C:\bob\x", p.Out)
        Assert.Equal("bob", p.User)
        Assert.Equal(2.5, p.Ratio)
        Assert.Equal(2L, p.Big)

        Dim b As Object = New Arguments
        ' A value that does not convert still lets the parse succeed. Count keeps its default 1
        ' for "abc", and "-big -1" leaves Big at 2.
        Assert.True(Tools.ApplCLAs_Parse(Args("-COUNT", "abc", "-big", "-1"), b))
        Assert.Equal(1, DirectCast(b, Arguments).Count)
        Assert.Equal(2L, DirectCast(b, Arguments).Big)
        Assert.Equal("out.txt", DirectCast(b, Arguments).Out)
        ' An unknown option together with a loose value makes the parse return False.
        Assert.False(Tools.ApplCLAs_Parse(Args("-unknown", "1", "loose"), b))

        Dim c As Object = New Arguments
        ' #d# takes the value of -d, which is no property of Arguments.
        Tools.ApplCLAs_Parse(Args("-out", "#d#\#user#", "-d", "C:", "-user", "bob"), c)
        Assert.Equal("C:\bob", DirectCast(c, Arguments).Out)
    End Sub

    <Fact>
    Public Sub J15_HelpAndEchoTexts()
        Dim help = Tools.HelpAutoDocu_Get(New Arguments)
        Dim nl = Environment.NewLine
        ' Lines of the help are joined with Environment.NewLine, while \n inside an attribute text
        ' becomes vbCrLf. Where NewLine is a bare line feed, the two differ.
        Assert.Contains("Usage" & nl & "First line" & vbCrLf & "Second line", help)
        ' The option is shown in the property's own casing, and the example line uses the second
        ' Param argument.
        Assert.Contains(" Parameter..: -Count" & nl & " Description: How many" & nl & " Example....: -Count 5", help)
        ' A continuation line of a description is indented by 14 spaces, the length of "
        ' Description: ", so it lines up under the first line's text.
        Assert.Contains(" Description: Ratio" & vbCrLf & Space(14) & "of things", help)
        ' Each option is written on one line together with the value that follows it.
        Assert.Equal("CommandLineArgs transmitted:" & nl & "-a 1" & nl & "-b", Tools.TransmittedCLAs_Get(Args("-a", "1", "-b")))
    End Sub

    Private Shared ReadOnly Wednesday As Date = #12/16/2026 10:00:00 AM#

    <Fact>
    Public Sub J16_ScheduleDecidesWhetherAJobMayRun()
        ' TS is the time segment, WD the weekday range and JOBSMAX the run limit passed on through
        ' JobClientControl_Obj. Wednesday lies in 1-5, Sunday does not.
        Const Office = "[TS=08:00-17:00;WD=1-5;JOBSMAX=3]"
        Dim s As New TimeScheduler_cls("job")
        ' The fourth argument, 4, is the fallback for TRW, as the fallback case in the next test
        ' shows.
        Assert.True(s.ScheduleString_Valid_by_Time(Wednesday, Office, TimeSpan.FromMinutes(5), 4, 30))
        Assert.True(s.ResultTimeOk)
        Assert.True(s.ResultWeekDayOk)
        Assert.Equal(3, s.JobClientControl_Obj.JobExecuteMax)
        Assert.Contains("- Res:Action.JobExecuteMax: 3", s.ToString)
        Assert.Contains("- Par:Descripton..........: job", s.ToString)

        Dim sunday As New TimeScheduler_cls("job")
        Assert.False(sunday.ScheduleString_Valid_by_Time(#12/20/2026 10:00:00 AM#, Office, TimeSpan.Zero, 4, 30))
        Assert.False(sunday.ResultWeekDayOk)
        ' When the schedule does not match, JobExecuteMax stays 0 instead of taking JOBSMAX.
        Assert.Equal(0, sunday.JobClientControl_Obj.JobExecuteMax)
        ' The weekday is what fails here, yet the comment reports that no valid time segment was
        ' found.
        Assert.Contains("No valid time segment found.", sunday.ResultScheduleAnalyseComment.ToString)
        Dim evening As New TimeScheduler_cls("job")
        Assert.False(evening.ScheduleString_Valid_by_Time(#12/16/2026 6:00:00 PM#, Office, TimeSpan.Zero, 4, 30))
        Assert.False(evening.ResultTimeOk)

        ' A segment whose end lies before its start wraps past midnight: 22:00-02:00 holds 01:00
        ' but not 03:00.
        Assert.True(New TimeScheduler_cls("n").ScheduleString_Valid_by_Time(#12/16/2026 1:00:00 AM#, "[TS=22:00-02:00]", TimeSpan.Zero, 4, 30))
        Assert.False(New TimeScheduler_cls("n").ScheduleString_Valid_by_Time(#12/16/2026 3:00:00 AM#, "[TS=22:00-02:00]", TimeSpan.Zero, 4, 30))
        ' An empty schedule string lets the job run.
        Assert.True(New TimeScheduler_cls("e").ScheduleString_Valid_by_Time(Wednesday, "", TimeSpan.Zero, 4, 30))
    End Sub

    <Fact>
    Public Sub J16_DatesRebootRedoAndWaitTimes()
        ' A single DA date must be the compare day, and a DA range holds every day from its first
        ' to its last.
        Assert.True(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday, "[TS=08:00-17:00;DA=2026/12/16]", TimeSpan.Zero, 4, 30))
        Assert.False(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday, "[TS=08:00-17:00;DA=2026/12/17]", TimeSpan.Zero, 4, 30))
        Assert.True(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday, "[TS=08:00-17:00;DA=2026/12/01-2026/12/31]", TimeSpan.Zero, 4, 30))
        Assert.False(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday, "[TS=08:00-17:00;DA=2027/01/01-2027/01/31]", TimeSpan.Zero, 4, 30))

        Dim reboot As New TimeScheduler_cls("r")
        ' The compare time 10:00 lies in the REBOOT window 09:30-10:30. This sets RebootDo and
        ' sets JobExecuteMax to 0 despite JOBSMAX=5, while the call still returns True.
        Assert.True(reboot.ScheduleString_Valid_by_Time(Wednesday, "[TS=08:00-17:00;JOBSMAX=5] [REBOOT=09:30-10:30]", TimeSpan.Zero, 4, 30))
        Assert.True(reboot.JobClientControl_Obj.RebootDo)
        Assert.Equal(0, reboot.JobClientControl_Obj.JobExecuteMax)
        Assert.Contains("Reboot Do", reboot.ResultScheduleAnalyseComment.ToString)

        ' REDO=600 cuts 08:00-17:00 into 10 minute slots: one run per slot.
        Const Redo = "[TS=08:00-17:00;REDO=600]"
        Dim compare As Date = #12/16/2026 10:05:00 AM#
        ' Slots of 10 minutes are counted from 08:00. 10:05 falls in the 10:00-10:10 slot and the
        ' last run at 09:55 in 09:50-10:00, so a run is due. A last run at 10:01 shares the slot
        ' and blocks it.
        Assert.True(New TimeScheduler_cls("x").ScheduleString_Valid_by_Time(compare, #12/16/2026 9:55:00 AM#, Redo, TimeSpan.Zero, 4, 30))
        Assert.False(New TimeScheduler_cls("x").ScheduleString_Valid_by_Time(compare, #12/16/2026 10:01:00 AM#, Redo, TimeSpan.Zero, 4, 30))

        Dim waits As New TimeScheduler_cls("w")
        waits.ScheduleString_Valid_by_Time(Wednesday, "[TRW=7;TWW=9;TS=08:00-17:00]", TimeSpan.Zero, 4, 30)
        ' TRW is read into TWR and TWW into TWW.
        Assert.Equal(7, waits.TWR)
        Assert.Equal(9, waits.TWW)
        Dim fallback As New TimeScheduler_cls("w")
        ' TRW=x does not parse, so TWR takes the fourth argument, 11.
        fallback.ScheduleString_Valid_by_Time(Wednesday, "[TRW=x;TS=08:00-17:00]", TimeSpan.Zero, 11, 30)
        Assert.Equal(11, fallback.TWR)
    End Sub

    <Fact>
    Public Sub J16_DashedDatesAndValuesEndingAtTheNextSemicolon()
        ' Dates may use dashes instead of slashes.
        Const Day = "[TS=08:00-17:00;DA=2026-12-16]"
        Assert.True(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday, Day, TimeSpan.Zero, 4, 30))
        Assert.False(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday.AddDays(1), Day, TimeSpan.Zero, 4, 30))
        ' In the dashed form, the range's own dash sits between two dashed dates. Both ends are
        ' included, and the day after the end is not.
        Const Range = "[TS=08:00-17:00;DA=2026-12-01-2026-12-16]"
        Assert.True(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(#12/1/2026 10:00:00 AM#, Range, TimeSpan.Zero, 4, 30))
        Assert.True(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday, Range, TimeSpan.Zero, 4, 30))
        Assert.False(New TimeScheduler_cls("d").ScheduleString_Valid_by_Time(Wednesday.AddDays(1), Range, TimeSpan.Zero, 4, 30))

        Dim first As New TimeScheduler_cls("f")
        ' Each value ends at the next semicolon, so the order of keys in a segment does not
        ' matter: JOBSMAX reads 3 and REDO reads 600.
        Assert.True(first.ScheduleString_Valid_by_Time(#12/16/2026 10:05:00 AM#, #12/16/2026 9:55:00 AM#, "[JOBSMAX=3;REDO=600;TS=08:00-17:00]", TimeSpan.Zero, 4, 30))
        Assert.Equal(3, first.JobClientControl_Obj.JobExecuteMax)
        Assert.Equal(600, first.JobClientControl_Obj.RedoIntervall)

        ' The first window ends at the next segment's TP, whatever follows it there.
        Assert.True(New TimeScheduler_cls("tp").ScheduleString_Valid_by_Time(Date.Today.AddMinutes(620), "[TP=10:00] [TP=10:30;JOBSMAX=2]", TimeSpan.Zero, 4, 30))
    End Sub

    <Fact>
    Public Sub J17_EndOfScheduleAndReferenceChecks()
        Dim s As New TimeScheduler_cls("end")
        Const Schedule = "[TS=08:00-17:00;DA=2026/12/01-2026/12/16]"
        ' ScheduleString_is_AtEndOfTime judges the compare time of the latest
        ' ScheduleString_Valid_by_Time call. 16:59 on the range's last day is before the 17:00
        ' end, and 17:00 itself is at the end.
        s.ScheduleString_Valid_by_Time(#12/16/2026 4:59:00 PM#, Schedule, TimeSpan.Zero, 4, 30)
        Assert.False(s.ScheduleString_is_AtEndOfTime())
        s.ScheduleString_Valid_by_Time(#12/16/2026 5:00:00 PM#, Schedule, TimeSpan.Zero, 4, 30)
        Assert.True(s.ScheduleString_is_AtEndOfTime())
        s.ScheduleString_Valid_by_Time(#12/16/2026 4:59:00 PM#, Schedule.Replace("/", "-"), TimeSpan.Zero, 4, 30)
        Assert.False(s.ScheduleString_is_AtEndOfTime())
        ' The morning after the last day is past the end in the dashed form too.
        s.ScheduleString_Valid_by_Time(#12/17/2026 8:00:00 AM#, Schedule.Replace("/", "-"), TimeSpan.Zero, 4, 30)
        Assert.True(s.ScheduleString_is_AtEndOfTime())
        ' A TS with only a start time, on a day before the range's last day, is not at the end.
        s.ScheduleString_Valid_by_Time(#12/15/2026 8:00:00 AM#, "[TS=08:00;DA=2026/12/01-2026/12/16]", TimeSpan.Zero, 4, 30)
        Assert.False(s.ScheduleString_is_AtEndOfTime())

        Dim left As Date = #12/16/2026 10:00:00 AM#
        Dim right As Date = #12/16/2026 11:00:00 AM#
        ' DateTimeCheckIf_Run takes the compare time, the last run and the window's bounds. 10:30
        ' lies inside 10:00-11:00 and the last run at 09:00 came before the window, so it runs.
        Assert.True(s.DateTimeCheckIf_Run(#12/16/2026 10:30:00 AM#, #12/16/2026 9:00:00 AM#, left, right))
        ' A last run at the window's start counts as already run in this window.
        Assert.False(s.DateTimeCheckIf_Run(#12/16/2026 10:30:00 AM#, left, left, right))
        ' The end bound is excluded: a compare time of exactly 11:00 does not run.
        Assert.False(s.DateTimeCheckIf_Run(right, #12/16/2026 9:00:00 AM#, left, right))

        Dim point As New TimeScheduler_cls("tp")
        point.ScheduleString_Valid_by_Time(Wednesday, "[DA=2026/12/16]", TimeSpan.FromMinutes(5), 4, 30)
        ' Only the time of day of the point counts. 09:00 has passed by the 10:00 compare time and
        ' the last run at 08:00 came before it, so it is due. A last run at 09:30, after the
        ' point, is not due.
        Assert.True(point.Time_Valid_by_ReferenzDateTime(#12/16/2026 8:00:00 AM#, Wednesday, #1/1/0001 9:00:00 AM#))
        Assert.False(point.Time_Valid_by_ReferenzDateTime(#12/16/2026 9:30:00 AM#, Wednesday, #1/1/0001 9:00:00 AM#))
        ' Never run: due unless the point still lies within the time span ahead.
        Assert.True(point.Time_Valid_by_ReferenzDateTime(#1/1/1900#, Wednesday, #12/16/2026 9:00:00 AM#))
        ' 10:03 is 3 minutes after the 10:00 compare time, inside the 5 minute span passed above,
        ' so it is not due yet.
        Assert.False(point.Time_Valid_by_ReferenzDateTime(#1/1/1900#, Wednesday, #12/16/2026 10:03:00 AM#))
    End Sub

End Class
