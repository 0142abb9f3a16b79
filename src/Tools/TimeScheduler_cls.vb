' Evaluates a bracketed schedule text against a point in time and decides whether a job may run
' now, whether a reboot is due and how many jobs may execute. ScheduleString_Valid_by_Time is the
' main path: it uppercases the text, cuts it into "[...]" segments, moves REBOOT segments to the
' front, then resets the result fields for each segment and walks its KEY=VALUE tokens until the
' time, weekday and date checks agree, so the first matching segment wins. The result flags,
' JobClientControl_Obj and the comment builder are shared state; ToString reports them, and
' ScheduleString_is_AtEndOfTime and Time_Valid_by_ReferenzDateTime read them, so those calls
' belong after an analysis. The date #1/1/1900# serves throughout as "no value", and Option
' Compare Text makes string =, <> and Select Case comparisons case-insensitive.
Option Compare Text

Namespace VALSALOR.Tools
Public Class TimeScheduler_cls

    Sub New(ByVal TimeScheduleDescripton_p As String)
        ' MyBase.New runs the property initializers first, so JobClientControl_Obj already exists
        ' when ResetToDefaultValues calls into it below.
        MyBase.New()
        ' Only the description is stored here; the schedule text itself arrives later through
        ' ScheduleString_Valid_by_Time.
        Me.TimeScheduleDescripton_p = TimeScheduleDescripton_p
        ' Standardwert = "1[2;T2011-10-14 00:36:46.000-2011-10-14 00:46:46.000;DA=2011-10-14-2011-11-07] [3;TP=2011-10-14 00:10:00;DA=2011-10-29] [5;TP=2011-10-14 00:30:00;DA=2011-10-29]"
        ' "1 [5;TS=14:50-15:07;DA=2011-10-14-2011-11-07] [3;TP=2011-10-14 00:10;DA=2011-10-29] [5;TP=2011-10-14 00:30;DA=2011-10-29]"

        Me.ResetToDefaultValues()

    End Sub

    ''' <summary>
    ''' Same as the one-argument constructor, but it replaces the initializer defaults of TWR (4)
    ''' and TWW (30) after the reset has run.
    ''' </summary>
    Sub New(ByVal TimeScheduleDescripton_p As String, ByVal TWR_p As Integer, ByVal TWW_p As Integer)
        ' Chaining keeps a single place where the reset happens, and the assignments below then
        ' win over the defaults.
        Me.New(TimeScheduleDescripton_p)
        TWR = TWR_p
        TWW = TWW_p
        ' Standardwert = "1[2;T2011-10-14 00:36:46.000-2011-10-14 00:46:46.000;DA=2011-10-14-2011-11-07] [3;TP=2011-10-14 00:10:00;DA=2011-10-29] [5;TP=2011-10-14 00:30:00;DA=2011-10-29]"
        ' "1 [5;TS=14:50-15:07;DA=2011-10-14-2011-11-07] [3;TP=2011-10-14 00:10;DA=2011-10-29] [5;TP=2011-10-14 00:30;DA=2011-10-29]"

    End Sub

    ''' <summary>
    ''' Runs once per segment inside ScheduleString_Valid_by_Time, so flags from a rejected segment
    ''' never carry into the next one. TWR, TWW, ResultDatumsDay1/2 and the comment builder are not
    ''' touched here and keep their values across segments and calls.
    ''' </summary>
    Sub ResetToDefaultValues()
        Me.ResultIsDateSpan = False ' True = Wenn der Zeitplan ein DatumsBereich bzw. ein Array-Datum ist 
        Me.ResultIsDatePoint = False ' True = Wenn das Timeschedule DatumsPunkt-Value ist
        Me.ResultIsTimeSpan = False ' True = Wenn der Zeitplan ein ZeitsBereich bzw. ein Array-Datum ist 
        Me.ResultIsDatePoint = False ' True = Wenn das Timeschedule DatumsPunkt-Value ist
        Me.ResultIsDateDependent = False ' True = Wenn das Timeschedule ein DatumsValue ist also DatumAbhängig ist
        Me.ResultScheduldeDateTimeIsValid = False ' True = Zeitplan ist korrekt
        ' The sentinel date lets ToString print "- -" when no TP point has matched.
        Me.ResultSchedulerTimePoint = #1/1/1900#
        Me.TS_TimeL_DT = #1/1/1900#
        Me.TS_TimeR_DT = #1/1/1900#
        Me.ResultTimeOk = False ' True = Zeitplan paßt bzgl des Datums d.h. ist Grün
        Me.ResultWeekDayOk = False ' True = Zeitplan paßt bzgl des Datums d.h. ist Grün
        Me.ResultDateOk = False ' True = Zeitplan paßt bzgl des Datums d.h. ist Grün
        ' JOBSMAX, REDO and the reboot flag therefore count per segment: each segment must set its
        ' own values again.
        JobClientControl_Obj.ResetToDefaultValue()
    End Sub

    ''' <summary>
    ''' Holds JobExecuteMax, RedoIntervall and RebootDo for the current analysis;
    ''' ScheduleString_Valid_by_Time sets JobExecuteMax to 0 when nothing is valid or a reboot is
    ''' due.
    ''' </summary>
    Property JobClientControl_Obj As New JobClientControl_cls
    ''' <summary>
    ''' Length of the run window after a TP point when no second TP follows; each analysis
    ''' overwrites it, and Time_Valid_by_ReferenzDateTime passes it on as well.
    ''' </summary>
    Private Property TimePointTimeSpann As TimeSpan ' TimeSpan des Datums laufen lassen ist braucht den Wert hier nicht zu speichern
    ''' <summary>
    ''' A TRW token in the schedule overwrites this; when that token's value does not parse, the
    ''' caller's default is used instead of the current value.
    ''' </summary>
    Property TWR As Integer = 4

    ''' <summary>
    ''' A TWW token overwrites this, with the same fallback to the caller's default on an unparsable
    ''' value.
    ''' </summary>
    Property TWW As Integer = 30

    ''' <summary>
    ''' After an analysis this holds the segment that made the schedule valid, or the last segment
    ''' when none did.
    ''' </summary>
    Property TimeScheduleSegmentLastAnalysed As String = ""

    ''' <summary>
    ''' This is the segment after the current one, or the current one itself at the end of the list;
    ''' the TP handling looks here for a closing TP.
    ''' </summary>
    Property TimeScheduleSegmentNext As String

    ''' <summary>
    ''' AppendLine only adds lines, so messages build up across calls on the same instance.
    ''' </summary>
    Property ResultScheduleAnalyseComment As New System.Text.StringBuilder
    Property ResultIsDateSpan As Boolean ' True = Wenn der Zeitplan ein DatumsBereich bzw. ein Array-Datum ist 
    Property ResultIsDatePoint As Boolean ' True = Wenn das Timeschedule DatumsPunkt-Value ist 
    Property ResultIsTimeSpan As Boolean ' True = Wenn der Zeitplan ein ZeitsBereich bzw. ein Array-Datum ist 
    ''' <summary>
    ''' Left and right ends of the last TS token read; the REDO slot arithmetic counts its seconds
    ''' from TS_TimeL_DT.
    ''' </summary>
    Property TS_TimeL_DT As Date
    Property TS_TimeR_DT As Date
    Property ResultIsTimePoint As Boolean ' True = Wenn das Timeschedule DatumsPunkt-Value ist 
    ''' <summary>
    ''' Set only when a TP token passes its run check, holding the TP moment placed on the compare
    ''' date.
    ''' </summary>
    Property ResultSchedulerTimePoint As Date
    Property ResultIsDateDependent As Boolean ' True = Wenn das Timeschedule ein DatumsValue ist also DatumAbhängig ist 
    Property ResultScheduldeDateTimeIsValid As Boolean ' True = Zeitplan ist korrekt

    ''' <summary>
    ''' Builds one moment per segment from its latest TS or TP time of day and its latest DA day,
    ''' and reports whether DateTimeCompare_p has reached the largest of them. Example: a segment
    ''' with TS=14:50-15:07 and a DA span ending on day D gives D at 15:07. The method reads
    ''' TimeScheduleString and DateTimeCompare_p, so an analysis, or setting both fields directly,
    ''' has to come first.
    ''' </summary>
    Function ScheduleString_is_AtEndOfTime() As Boolean
        Dim DateTime_Date_Max As Date = #1/1/1900#
        Dim DateTime_Time_Max As Date = #1/1/1900#
        Dim DateTime_Max As Date = #1/1/1900#
        Dim DateTime_Max_absolute As Date = #1/1/1900#
        Dim TimeSchedule_Trim_ToUpper As String
        ' Reads the stored original text, not the uppercased copy; the command match below
        ' uppercases each command itself.
        TimeSchedule_Trim_ToUpper = TimeScheduleString.Trim()
        ' Splitting on both brackets also gives any text in front of the first "[" as a segment of
        ' its own; such a segment has no KEY=VALUE tokens and adds nothing.
        Dim TimeSchedule_strArray() As String = TimeSchedule_Trim_ToUpper.Split(New String() {"[", "]"}, StringSplitOptions.RemoveEmptyEntries)

        For Each TimeScheduleSegment_i As String In TimeSchedule_strArray
            ' The per-segment maxima start again from the sentinel, so one segment's values never
            ' mix with another's.
            DateTime_Max = #1/1/1900#
            DateTime_Date_Max = #1/1/1900#
            DateTime_Time_Max = #1/1/1900#

            If TimeScheduleSegment_i.Trim() <> "" Then

                ' Tokens are split at ";" and at spaces, so a value that itself holds a space
                ' arrives as two separate tokens.
                Dim TimeSchedule_Trim_ToUpper_strArray() As String = TimeScheduleSegment_i.Trim().Split(
                New String() {";", " "}, StringSplitOptions.RemoveEmptyEntries)

                For Each TimeSchedule_Trim_ToUpper_i As String In TimeSchedule_Trim_ToUpper_strArray

                    Dim TimeScheduleSegment_Command_Value_StrArray_i As String() = TimeSchedule_Trim_ToUpper_i.Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                    ' Only a token with exactly one non-empty part on each side of "=" counts;
                    ' "TS=" with nothing after it gives a single part and is skipped.
                    If TimeScheduleSegment_Command_Value_StrArray_i.GetUpperBound(0) = 1 Then
                        Dim Command_ToUpper As String
                        Dim Value_Trim As String
                        Command_ToUpper = TimeScheduleSegment_Command_Value_StrArray_i(0)
                        Value_Trim = TimeScheduleSegment_Command_Value_StrArray_i(1)
                        If (Command_ToUpper.Trim() <> "") And (Value_Trim.Trim() <> "") Then

                            Select Case Command_ToUpper.ToUpper()
                                Case "TS"
                                    Dim TimePeriodOrPoint_TS_strArray_Value As String() = Value_Trim.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
                                    ' As in the validation, only a TS value of exactly two parts counts.
                                    If TimePeriodOrPoint_TS_strArray_Value.GetUpperBound(0) = 1 Then
                                        ' TimeGetMax compares only the time of day, so the date
                                        ' part of a TS value does not matter for this maximum.
                                        DateTime_Time_Max = TimeGetMax(DateTime_Time_Max, JF_Tools.CTypeTryDefault(Of Date)(TimePeriodOrPoint_TS_strArray_Value(0), #1/1/1900#))
                                        DateTime_Time_Max = TimeGetMax(DateTime_Time_Max, JF_Tools.CTypeTryDefault(Of Date)(TimePeriodOrPoint_TS_strArray_Value(1), #1/1/1900#))
                                    End If

                                Case "TP"
                                    ' A TP value that fails to parse becomes the sentinel, which
                                    ' TimeGetMax ignores.
                                    DateTime_Time_Max = TimeGetMax(DateTime_Time_Max, JF_Tools.CTypeTryDefault(Of Date)(Value_Trim, #1/1/1900#))

                                Case "DA"
                                    ' DateValueSplit decides whether the DA value is a single day
                                    ' or a span of two days.
                                    Dim TimePeriodDate_DA_strArray_Value As String() = DateValueSplit(Value_Trim)
                                    Select Case TimePeriodDate_DA_strArray_Value.Length
                                        Case 1
                                            ' A single day is parsed from the whole value, not
                                            ' from the split element; both are the same text in
                                            ' this case.
                                            DateTime_Date_Max = DateTimeGetMax(DateTime_Date_Max, JF_Tools.CTypeTryDefault(Of Date)(Value_Trim, #1/1/1900#))
                                        Case Is > 1
                                            ' For a span, both ends take part in the maximum, so
                                            ' the later day wins even if it is written first.
                                            DateTime_Date_Max = DateTimeGetMax(DateTime_Date_Max, JF_Tools.CTypeTryDefault(Of Date)(TimePeriodDate_DA_strArray_Value(0), #1/1/1900#))
                                            DateTime_Date_Max = DateTimeGetMax(DateTime_Date_Max, JF_Tools.CTypeTryDefault(Of Date)(TimePeriodDate_DA_strArray_Value(1), #1/1/1900#))
                                    End Select

                                Case Else
                                    ' unbekante Anweisung 
                            End Select
                        End If
                    End If
                Next

                ' Puts the segment's latest time of day onto its latest day. With no DA token the
                ' day stays 1900-01-01, and adding the time gives a value that DateTimeGetMax no
                ' longer treats as the sentinel, so a segment without DA yields an early moment.
                DateTime_Max = DateTime_Date_Max.AddTicks(DateTime_Time_Max.TimeOfDay.Ticks)
                ' The largest moment over all segments is the end of the schedule.
                DateTime_Max_absolute = DateTimeGetMax(DateTime_Max_absolute, DateTime_Max)

            End If
        Next


        ' True once the compare time is at or past that end; a text with no usable values leaves
        ' the maximum at 1900-01-01, which any later compare time reaches.
        Return Me.DateTimeCompare_p >= DateTime_Max_absolute

    End Function

    ''' <summary>
    ''' This is the reference time of the last analysis; it is public so
    ''' ScheduleString_is_AtEndOfTime can also be driven without one.
    ''' </summary>
    Public DateTimeCompare_p As Date = #1/1/1900#
    ''' <summary>
    ''' One date, or two dates joined by "-", each of which may hold "-" itself (2011-10-14-2011-11-07).
    ''' </summary>
    Private Function DateValueSplit(ByVal Value_p As String) As String()
        ' This variable only receives the parse output; its value is never read.
        Dim Date_i As Date
        ' If the whole value is already a date, it is treated as one day.
        If JF_Tools.CTypeTry(Of Date)(Value_p, Date_i) Then Return New String() {Value_p}
        ' Each "-" is tried as the split point in turn, from left to right. For two yyyy-MM-dd
        ' days the early cuts fail because one side will not parse, and the first cut where both
        ' halves parse is returned.
        Dim Pos_i As Integer = Value_p.IndexOf("-")
        ' A "-" at position 0 ends the search at once, since Pos_i > 0 no longer holds.
        While Pos_i > 0
            If JF_Tools.CTypeTry(Of Date)(Value_p.Substring(0, Pos_i), Date_i) And JF_Tools.CTypeTry(Of Date)(Value_p.Substring(Pos_i + 1), Date_i) Then
                Return New String() {Value_p.Substring(0, Pos_i), Value_p.Substring(Pos_i + 1)}
            End If
            Pos_i = Value_p.IndexOf("-", Pos_i + 1)
        End While
        ' The fallback is a plain split on "-", so callers may receive more than two parts; the
        ' span branches read only the first two.
        Return Value_p.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
    End Function
    ''' <summary>
    ''' Maximum of two dates that ignores the sentinel, so a value that failed to parse never
    ''' becomes the maximum.
    ''' </summary>
    Private Function DateTimeGetMax(ByVal DateTimeMaxCurr As Date, ByVal DateTimeNew As Date) As Date
        If (DateTimeNew <> #1/1/1900#) And (DateTimeNew > DateTimeMaxCurr) Then
            Return DateTimeNew
        Else
            Return DateTimeMaxCurr
        End If
    End Function

    ''' <summary>
    ''' Like DateTimeGetMax, but it compares only TimeOfDay and returns the whole Date that holds
    ''' the later time.
    ''' </summary>
    Private Function TimeGetMax(ByVal DateTimeMaxCurr As Date, ByVal DateTimeNew As Date) As Date
        If (DateTimeNew <> #1/1/1900#) And (DateTimeNew.TimeOfDay > DateTimeMaxCurr.TimeOfDay) Then
            Return DateTimeNew
        Else
            Return DateTimeMaxCurr
        End If
    End Function

    ''' <summary>
    ''' Moves every element whose uppercased text contains ItemName to index 0 by shifting the
    ''' earlier elements down one place. Example: [A, R1, B, R2] with both R items matching becomes
    ''' [R1, A, B, R2] and then [R2, R1, A, B], so matches end up in front in reverse order.
    ''' </summary>
    Private Sub TimeSchedule_strArray_Item_MoveToTop(ByRef TimeSchedule_strArray() As String, ByVal ItemName As String)

        Dim TimeSchedule_strArray_Item_i As Integer = 0
        Dim TimeSchedule_strArray_Item_j As Integer = 0
        Dim TimeSchedule_strArray_Item_Temp As String

        For TimeSchedule_strArray_Item_i = 0 To TimeSchedule_strArray.Length - 1
            If TimeSchedule_strArray(TimeSchedule_strArray_Item_i).ToUpper().Contains(ItemName) Then

                TimeSchedule_strArray_Item_Temp = TimeSchedule_strArray(TimeSchedule_strArray_Item_i)

                ' Shifting from position i down to 1 overwrites the moved item's old slot, which
                ' is why it is saved in Temp first.
                For TimeSchedule_strArray_Item_j = TimeSchedule_strArray_Item_i To 1 Step -1
                    TimeSchedule_strArray(TimeSchedule_strArray_Item_j) = TimeSchedule_strArray(TimeSchedule_strArray_Item_j - 1)
                Next

                TimeSchedule_strArray(0) = TimeSchedule_strArray_Item_Temp

            End If
        Next
    End Sub

    ''' <summary>
    ''' Full multi-line report of the parameters and results of the last analysis, built on top of
    ''' the two short forms.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ToStringShort1() & vbNewLine & ToStringShort2() & vbNewLine & _
         String.Format("- Has:TimeSpan............: {0}", ResultIsTimeSpan) & vbNewLine & _
         String.Format("- Has:DateSpan............: {0}", ResultIsDateSpan) & vbNewLine & _
         String.Format("- Has:TimePoint...........: {0}", ResultIsTimePoint) & vbNewLine & _
         String.Format("- Has:DateDependent.......: {0}", ResultIsDateDependent) & vbNewLine & _
         String.Format("- Has:DatePoint...........: {0}", ResultIsDatePoint) & vbNewLine & _
         String.Format("- Has:SchedulerTimePoint..: {0}", IIf(ResultSchedulerTimePoint <> #1/1/1900#, ResultSchedulerTimePoint.ToString(), "- -").ToString()) & vbNewLine & _
         String.Format("- Res:Action.DoReboot.....: {0}", JobClientControl_Obj.RebootDo) & vbNewLine & _
         String.Format("- Res:Action.JobExecuteMax: {0}", JobClientControl_Obj.JobExecuteMax) & vbNewLine & _
         String.Format("- Res:TWR.Time.Wait.Run...: {0}", TWR) & vbNewLine & _
         String.Format("- Res:TWW.Time.Wait.Wait..: {0}", TWW) & vbNewLine & _
         String.Format("- Res:DateOk..............: {0}", ResultDateOk) & vbNewLine & _
         String.Format("- Res:WeekDayOk...........: {0}", ResultWeekDayOk) & vbNewLine & _
         String.Format("- Res:TimeOk..............: {0}", ResultTimeOk) & vbNewLine & _
         String.Format("- Res:IsAllVaild..........: {0}", ResultScheduldeDateTimeIsValid)
    End Function

    ''' <summary>
    ''' First line of the report: the description given to the constructor.
    ''' </summary>
    Function ToStringShort1() As String
        Return String.Format("- Par:Descripton..........: {0}", TimeScheduleDescripton_p)
    End Function

    Function ToStringShort2() As String
        ' A schedule spread over several lines is indented by 28 spaces after each line break,
        ' which is the width of the label "- Par:TimeScheduleString..: ", so its lines line up
        ' under the first.
        Return String.Format("- Par:TimeScheduleString..: {0}", TimeScheduleString.Trim().TrimEnd(vbCr).TrimEnd(vbLf)).Replace(vbNewLine, vbNewLine & StrDup(28, " ")) & vbNewLine & _
         String.Format("- Par:DateTimeCompare.....: {0}", Me.DateTimeCompare_p) & vbNewLine & _
         String.Format("- Par:DateTimePointLastRun: {0}", IIf(ProcessLastRunStart_DateTime <> #1/1/1900#, ProcessLastRunStart_DateTime.ToString(), "- -").ToString()) & vbNewLine & _
         String.Format("- Res:LastAnalysedSegment.: {0}", TimeScheduleSegmentLastAnalysed)
    End Function

    ''' <summary>
    ''' Start of the previous run as passed into the last analysis; it is used only for display
    ''' here, and the analysis uses its own parameter.
    ''' </summary>
    Public ProcessLastRunStart_DateTime As Date
    ''' <summary>
    ''' Keeps the schedule text unchanged as the caller passed it, for display and for
    ''' ScheduleString_is_AtEndOfTime; the analysis itself works on an uppercased copy.
    ''' </summary>
    Public TimeScheduleString As String = ""
    Public TimeScheduleDescripton_p As String = ""

    Public ResultTimeOk As Boolean = False ' True = Zeitplan paßt bzgl des Datums d.h. ist Grün
    Public ResultWeekDayOk As Boolean = False ' True = Zeitplan paßt bzgl des Datums d.h. ist Grün
    Public ResultDateOk As Boolean = False ' True = Zeitplan paßt bzgl des Datums d.h. ist Grün
    ''' <summary>
    ''' Written by the DA branch and not reset between segments, so it keeps the last parsed DA day.
    ''' </summary>
    Public ResultDatumsDay1 As Date = #1/1/1900# ' Minimum Datum von Arbeitstag
    ''' <summary>
    ''' Second day of the last DA span, with the same lifetime as ResultDatumsDay1.
    ''' </summary>
    Public ResultDatumsDay2 As Date = #1/1/1900# ' Maximum Datum von Arbeitstag
    ''' <summary>
    ''' Decides whether the schedule allows a run at TimePointCompare_p. It stores the inputs,
    ''' splits the uppercased text into segments and, per segment, sets starting flags from which
    ''' keys are present, then reads JOBSMAX and REDO and walks the tokens; after each token it
    ''' checks time, weekday and date together. The first valid segment ends the search, and the
    ''' result is returned and kept in ResultScheduldeDateTimeIsValid.
    ''' </summary>
    Function ScheduleString_Valid_by_Time(ByVal TimePointCompare_p As DateTime, ByVal ProcessLastRunStart_DateTime_p As DateTime, ByVal TimeScheduleString_p As String, ByVal TimePointTimeSpann_p As TimeSpan, ByVal TRW_WaitTimeForNextServerConnection_DefaultValue_p As Integer, ByVal TWW_WaitWaitTime_DefaultValue_p As Integer) As Boolean
        Me.TimePointTimeSpann = TimePointTimeSpann_p 'TimeSpan des Datums laufen lassen ist braucht den Wert hier nicht zu speichern
        Me.TimeScheduleString = TimeScheduleString_p
        ' From here on only the uppercased copy is used, so the key tests below can match
        ' uppercase names with Contains, which ignores Option Compare.
        TimeScheduleString_p = TimeScheduleString_p.Trim().ToUpper()
        ' The reference time is stored in the field as well, so ScheduleString_is_AtEndOfTime and
        ' the REDO arithmetic see the same moment.
        DateTimeCompare_p = TimePointCompare_p
        Me.ProcessLastRunStart_DateTime = ProcessLastRunStart_DateTime_p

        ' Zeitplan1 = "2[4;TD=3:45-5:00;DA=2011-10-06] [5;TP=2011-10-01 4:00] "
        ' TD = Tageszeitspanne 
        ' DA = Datum oder Datumsspanne ist optional d.h. wenn nicht vorhanden hat der Zeitplan Gültigkeit
        If TimeScheduleString_p.Trim() = "" Then Return True


        ' Index-based loop, because each segment needs its successor for TimeScheduleSegmentNext.
        Dim TimeSchedule_strArray_i As Integer

        Dim TimeSchedule_Trim_ToUpper As String
        ' Line breaks and double spaces are removed and "] [" is joined, so that the bracket split
        ' gives no blank segments between brackets.
        TimeSchedule_Trim_ToUpper = TimeScheduleString_p.Replace(vbNewLine, "").Replace("  ", "").Replace("] [", "][").Trim()
        Dim TimeSchedule_strArray() As String = TimeSchedule_Trim_ToUpper.Split(New String() {"[", "]"}, StringSplitOptions.RemoveEmptyEntries)
        ' REBOOT segments are checked first, so a due reboot ends the search before any ordinary
        ' run segment can match.
        TimeSchedule_strArray_Item_MoveToTop(TimeSchedule_strArray, "REBOOT")

        For TimeSchedule_strArray_i = 0 To TimeSchedule_strArray.Length - 1
            Me.TimeScheduleSegmentLastAnalysed = TimeSchedule_strArray(TimeSchedule_strArray_i)
            ' Math.Min keeps the index in range; at the last segment the "next" one is the segment
            ' itself.
            Me.TimeScheduleSegmentNext = TimeSchedule_strArray(Math.Min(TimeSchedule_strArray.Length - 1, TimeSchedule_strArray_i + 1))
            If TimeScheduleSegmentLastAnalysed.Trim() <> "" Then

                ' Every segment starts from cleared flags, including the reboot flag and job
                ' limits held in JobClientControl_Obj.
                ResetToDefaultValues()

                ' With a DA key present, the date stays not-OK until the DA token is actually
                ' read. This keeps the per-token check at the end of the loop from accepting the
                ' segment on time alone before its DA token has been reached; a segment without DA
                ' counts as valid on any day.
                If Me.TimeScheduleSegmentLastAnalysed.Contains("DA=") Then
                    Me.ResultDateOk = False
                    ResultIsDateDependent = True ' True = Wenn das Timeschedule ein DatumsValue ist also DatumAbhängig ist 
                Else
                    Me.ResultDateOk = True ' Datum ist nicht vorhanden also immer gültig 
                    ResultIsDateDependent = False ' True = Wenn das Timeschedule ein DatumsValue ist also DatumAbhängig ist 
                End If
                ' Time always starts as not-OK, so a segment needs a passing TS, TP or REBOOT
                ' token to become valid.
                Me.ResultTimeOk = False
                ' Weekday works like date: only a WD key forces a check, and a segment without WD
                ' counts as valid on every weekday.
                If Me.TimeScheduleSegmentLastAnalysed.Contains("WD=") Then
                    Me.ResultWeekDayOk = False
                Else
                    Me.ResultWeekDayOk = True
                End If
                ' ****************************************************************
                ' Work with direkt main-process-loop variables 
                ' ****************************************************************
                If Me.TimeScheduleSegmentLastAnalysed.Contains("JOBSMAX=") Then
                    ' JOBSMAX and REDO are read from the whole segment before the token loop, up to
                    ' the next ";", so their position in the segment does not matter. An unparsable
                    ' JOBSMAX gives 1; an unparsable REDO gives 0, which turns repetition off.
                    JobClientControl_Obj.JobExecuteMax = JF_Tools.CTypeTryDefault(Of Integer)(JF_ToolsString.StringFindNextWordBetweenWord(TimeScheduleSegmentLastAnalysed, "JOBSMAX=", ";", 1, 0, ""), 1)
                End If
                ' REDO is the slot length used by the repeat check further down; without REDO, or
                ' with 0, a time span segment is not limited by slots.
                If Me.TimeScheduleSegmentLastAnalysed.Contains("REDO=") Then
                    JobClientControl_Obj.RedoIntervall = JF_Tools.CTypeTryDefault(Of Integer)(JF_ToolsString.StringFindNextWordBetweenWord(TimeScheduleSegmentLastAnalysed, "REDO=", ";", 1, 0, ""), 0)
                End If
                ' ****************************************************************
                Dim TimeSchedule_Trim_ToUpper_strArray() As String = Me.TimeScheduleSegmentLastAnalysed.Trim().Split(New String() {";", " "}, StringSplitOptions.RemoveEmptyEntries)
                ' Tokens are read in order and the loop stops at the first token after which the
                ' segment is valid, so tokens behind that point are not read.
                For Each TimeSchedule_Trim_ToUpper_i As String In TimeSchedule_Trim_ToUpper_strArray

                    Dim TimeScheduleSegment_Command_Value_StrArray_i As String() = TimeSchedule_Trim_ToUpper_i.Split(New String() {"="}, StringSplitOptions.RemoveEmptyEntries)
                    ' Only tokens of the form KEY=VALUE with both sides non-empty count; others,
                    ' such as the segment's leading number, fall through untouched.
                    If TimeScheduleSegment_Command_Value_StrArray_i.GetUpperBound(0) = 1 Then
                        Dim Command_ToUpper As String
                        Dim Value_Trim As String
                        Command_ToUpper = TimeScheduleSegment_Command_Value_StrArray_i(0)
                        Value_Trim = TimeScheduleSegment_Command_Value_StrArray_i(1)
                        If (Command_ToUpper.Trim() <> "") And (Value_Trim.Trim() <> "") Then
                            ' The segment was uppercased, so these uppercase labels match the keys
                            ' however they were written.
                            Select Case Command_ToUpper
                                Case "TRW"
                                    ' The schedule key is spelled TRW while the property is TWR.
                                    TWR = JF_Tools.CTypeTryDefault(Of Integer)(Value_Trim, TRW_WaitTimeForNextServerConnection_DefaultValue_p)
                                Case "TWW"
                                    TWW = JF_Tools.CTypeTryDefault(Of Integer)(Value_Trim, TWW_WaitWaitTime_DefaultValue_p)
                                Case "WD"
                                    ' "*" accepts every weekday.
                                    If Value_Trim = "*" Then
                                        Me.ResultWeekDayOk = True

                                    Else
                                        ' WD von Mo-So 
                                        Dim weekdayFrom As Integer = -1
                                        Dim weekdayTo As Integer = -1
                                        ' Only the first character of each part is read as a day
                                        ' number from 1 to 7, so "1-5" reads as days 1 to 5, while
                                        ' a letter gives -1 and matches nothing.
                                        Dim TimeSchedule_Trim_ToUpperWeekDayX_strArray() As String = Value_Trim.Split("-")
                                        If TimeSchedule_Trim_ToUpperWeekDayX_strArray.Length > 0 Then
                                            weekdayFrom = JF_Tools.CTypeTryDefault(Of Integer)(TimeSchedule_Trim_ToUpperWeekDayX_strArray(0).Substring(0, 1), -1)
                                            If TimeSchedule_Trim_ToUpperWeekDayX_strArray.Length > 1 Then
                                                If TimeSchedule_Trim_ToUpperWeekDayX_strArray(1).Length > 0 Then
                                                    weekdayTo = JF_Tools.CTypeTryDefault(Of Integer)(TimeSchedule_Trim_ToUpperWeekDayX_strArray(1).Substring(0, 1), -1)
                                                End If
                                            End If
                                        End If
                                        ' DayOfWeek runs from Sunday = 0 to Saturday = 6; Sunday
                                        ' is moved to 7 so that Monday = 1 through Sunday = 7
                                        ' matches the schedule numbering.
                                        Dim WeekDay_DayOfWeek_i = If(TimePointCompare_p.DayOfWeek = DayOfWeek.Sunday, 7, TimePointCompare_p.DayOfWeek)
                                        ' A first day outside 1..7 leaves ResultWeekDayOk at the
                                        ' value the segment started with.
                                        If weekdayFrom >= 1 And weekdayFrom <= 7 Then
                                            ' A single day such as "3" matches only that day.
                                            If WeekDay_DayOfWeek_i = weekdayFrom Then
                                                Me.ResultWeekDayOk = True
                                            End If
                                            If weekdayTo > -1 Then
                                                ' In order, "2-5" accepts days 2 to 5 inclusive.
                                                If weekdayTo > weekdayFrom Then
                                                    If WeekDay_DayOfWeek_i >= weekdayFrom And WeekDay_DayOfWeek_i <= weekdayTo Then
                                                        Me.ResultWeekDayOk = True
                                                    End If
                                                ElseIf weekdayTo < weekdayFrom Then
                                                    If WeekDay_DayOfWeek_i <= weekdayFrom And WeekDay_DayOfWeek_i >= weekdayTo Then
                                                        Me.ResultWeekDayOk = True
                                                    End If

                                                End If

                                            End If
                                        End If
                                        ' Fertig WD von Mo-So 
                                    End If
                                Case "TS"
                                    ' Only a value of exactly two parts forms a time span; a value
                                    ' holding full yyyy-MM-dd dates splits into more parts and is
                                    ' ignored.
                                    Dim TimePeriodOrPoint_TS_strArray As String() = Value_Trim.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
                                    If TimePeriodOrPoint_TS_strArray.GetUpperBound(0) = 1 Then
                                        TS_TimeL_DT = JF_Tools.CTypeTryDefault(Of Date)(TimePeriodOrPoint_TS_strArray(0), #1/1/1900#)
                                        TS_TimeR_DT = JF_Tools.CTypeTryDefault(Of Date)(TimePeriodOrPoint_TS_strArray(1), #1/1/1900#)
                                        ' The span flag is set even if a side fails to parse; it
                                        ' decides later whether the REDO slot check applies.
                                        Me.ResultIsTimeSpan = True ' True = Wenn der Zeitplan ein ZeitsBereich bzw. ein Array-Datum ist 
                                        Me.ResultIsDatePoint = False ' True = Wenn das Timeschedule DatumsPunkt-Value ist 
                                        If TS_TimeL_DT <> #1/1/1900# And TS_TimeR_DT <> #1/1/1900# Then
                                            ' In order, the span is inclusive at both ends:
                                            ' TS=14:50-15:07 accepts 15:07 but not 15:08.
                                            If TS_TimeL_DT < TS_TimeR_DT Then
                                                If TimePointCompare_p.TimeOfDay >= TS_TimeL_DT.TimeOfDay And TimePointCompare_p.TimeOfDay <= TS_TimeR_DT.TimeOfDay Then
                                                    Me.ResultTimeOk = True
                                                End If
                                            Else
                                                ' A left end at or after the right end wraps past
                                                ' midnight: TS=22:00-02:00 accepts 23:00 or 01:00
                                                ' but not 12:00.
                                                If TimePointCompare_p.TimeOfDay >= TS_TimeL_DT.TimeOfDay Or TimePointCompare_p.TimeOfDay <= TS_TimeR_DT.TimeOfDay Then
                                                    Me.ResultTimeOk = True
                                                End If
                                            End If
                                        End If

                                    End If
                                Case "TP"
                                    '  Zeitpunkt-Verarbeitung 
                                    ' ****************************
                                    ' Teil1. - DayDependent-Eigenschaft festlegen
                                    Dim TimePointOfShedulerDef_DateTime As DateTime = JF_Tools.CTypeTryDefault(Of Date)(Value_Trim, #1/1/1900#)
                                    If TimePointOfShedulerDef_DateTime <> #1/1/1900# Then
                                        Dim TimePointOfShedulerDef_Test_DateTime As DateTime = #1/1/1900#
                                        ' Datum und Tag-abhängig weitersetzen
                                        If TimePointOfShedulerDef_DateTime.Year <= 1 Then ' ermittelten Datumzeitwert mit ergänzten aktuellen Datum setzen (nur wenn Jahr<=1 
                                            ' A value without a date part parses to year 1. It is
                                            ' placed on the date of TimePointCompare_p.
                                            TimePointOfShedulerDef_DateTime = TimePointCompare_p.Date.AddTicks(TimePointOfShedulerDef_DateTime.TimeOfDay.Ticks())
                                        End If

                                        ' Ermitteln, ob und wann der Prozess laufen soll 
                                        ' *************************************************
                                        ' Wenn 2 * TP=Datum existieren:
                                        '   TP=DatumTestStart-DatumTestEnde 
                                        ' Teil2. - OPTIONALES Schauen, ob eine Timespann Timeframe vorhangen ist 
                                        If TimeScheduleSegmentNext.Contains("TP=") Then
                                            ' Reads the TP value of the next segment as the end of
                                            ' the window, keeping only what comes before the first
                                            ' ";" of the text the helper returns; a value without
                                            ' a date is placed on the compare date like the start.
                                            TimePointOfShedulerDef_Test_DateTime = JF_Tools.CTypeTryDefault(Of Date)(JF_ToolsString.StringFindNextWordBetweenWord(Me.TimeScheduleSegmentNext.Trim(), "TP=", " ", 1, 0, "").Split(";"c)(0), #1/1/1900#)
                                            If TimePointOfShedulerDef_Test_DateTime.Year <= 1 Then ' ermittelten Datumzeitwert mit ergänzten aktuellen Datum setzen (nur wenn Jahr<=1 
                                                TimePointOfShedulerDef_Test_DateTime = TimePointCompare_p.Date.AddTicks(TimePointOfShedulerDef_Test_DateTime.TimeOfDay.Ticks())
                                            End If
                                        End If
                                        ' Teil3: Entweder P2 Test_Datum existiert nicht oder P2 ist auch der ≤1 d.h. ist die gleiche 
                                        If (TimePointOfShedulerDef_Test_DateTime = #1/1/1900#) Or (TimePointOfShedulerDef_Test_DateTime = TimePointOfShedulerDef_DateTime) Then
                                            TimePointOfShedulerDef_Test_DateTime = TimePointOfShedulerDef_DateTime.Add(Me.TimePointTimeSpann)
                                        Else
                                            ' Prüfen ob für den TestZeitpunkt auch automatisch auch die Datum-Zeit-Ergänzung stattfinden soll 
                                            If TimePointOfShedulerDef_Test_DateTime.Year <= 1 Then ' ermittelten Datumzeitwert mit ergänzten aktuellen Datum setzen (nur wenn Jahr<=1 
                                                TimePointOfShedulerDef_Test_DateTime = TimePointOfShedulerDef_DateTime.Date.Add(TimePointOfShedulerDef_Test_DateTime.TimeOfDay)
                                            End If

                                        End If

                                        ' Teil 4. DateTime_before_Schedule ermitteln (auf TP-Wert festgesetzt) 


                                        ResultTimeOk = Me.DateTimeCheckIf_Run(DT_Comp_p:=TimePointCompare_p, _
                                                        DT_RUNLast_p:=ProcessLastRunStart_DateTime_p, _
                                                        DT_Left_p:=TimePointOfShedulerDef_DateTime, _
                                                        DT_Right_p:=TimePointOfShedulerDef_Test_DateTime)
                                        If Me.ResultTimeOk Then

                                            Me.ResultIsTimeSpan = False ' True = Wenn der Zeitplan ein ZeitsBereich bzw. ein Array-Datum ist 
                                            Me.ResultIsDatePoint = True ' True = Wenn das Timeschedule DatumsPunkt-Value ist 

                                            ' The matched TP moment is kept for the report and for
                                            ' later checks of when the next run is due.
                                            Me.ResultSchedulerTimePoint = TimePointOfShedulerDef_DateTime ' Wichtig um zu prüfen  wann der nächste gültige Termin ist der bereitsdarin liegt oder noch in der Zukunft
                                        End If
                                    End If
                                    ' ****************************

                                    '       Zeitpunkt-Verarbeitung 

                                Case "DA"
                                    ' Each DA token starts as not-OK again, so only its own value
                                    ' decides the date result.
                                    Me.ResultDateOk = False
                                    Dim TimePeriodDate_DA_strArray As String() = DateValueSplit(Value_Trim)
                                    Select Case TimePeriodDate_DA_strArray.Length
                                        Case 1
                                            ' The whole value is parsed, not the split element;
                                            ' both are the same text when there is only one part.
                                            ResultDatumsDay1 = JF_Tools.CTypeTryDefault(Of Date)(Value_Trim, #1/1/1900#)
                                            If ResultDatumsDay1 <> #1/1/1900# Then
                                                Me.ResultIsDateSpan = False ' True = Wenn der Zeitplan ein DatumsBereich bzw. ein Array-Datum ist 
                                                Me.ResultIsDatePoint = True ' True = Wenn das Timeschedule DatumsPunkt-Value ist 

                                                ' Compares day only; the time of day in the
                                                ' reference time does not matter.
                                                If TimePointCompare_p.Date = ResultDatumsDay1.Date Then
                                                    Me.ResultDateOk = True
                                                End If
                                            End If

                                        Case Is > 1
                                            ResultDatumsDay1 = JF_Tools.CTypeTryDefault(Of Date)(TimePeriodDate_DA_strArray(0), #1/1/1900#)
                                            ResultDatumsDay2 = JF_Tools.CTypeTryDefault(Of Date)(TimePeriodDate_DA_strArray(1), #1/1/1900#)
                                            ' Both ends must parse; otherwise the date stays
                                            ' not-OK and both span flags keep their previous
                                            ' state.
                                            If ResultDatumsDay1 <> #1/1/1900# And ResultDatumsDay2 <> #1/1/1900# Then
                                                Me.ResultIsDateSpan = True ' True = Wenn der Zeitplan ein DatumsBereich bzw. ein Array-Datum ist 
                                                Me.ResultIsDatePoint = False ' True = Wenn das Timeschedule DatumsPunkt-Value ist 
                                                ' Inclusive at both ends, so the first and last day
                                                ' of the span both pass.
                                                If TimePointCompare_p.Date >= ResultDatumsDay1 And TimePointCompare_p.Date <= ResultDatumsDay2 Then
                                                    Me.ResultDateOk = True
                                                End If
                                            End If
                                    End Select

                                Case "REBOOT"
                                    ' The reboot flag is cleared for each REBOOT token, so only
                                    ' the last REBOOT token read in a segment decides it.
                                    JobClientControl_Obj.RebootDo = False
                                    ' Reboot-Verarbeitung 
                                    ' ****************************
                                    Dim TimePeriodOrPoint_TS_strArray As String() = Value_Trim.Split(New String() {"-"}, StringSplitOptions.RemoveEmptyEntries)
                                    Dim DT_Time_il As Date = #1/1/1900#
                                    Dim DT_Time_ir As Date = #1/1/1900#
                                    ' The window rules match TS: inclusive in order, wrapping past
                                    ' midnight when the left end is not earlier than the right.
                                    If TimePeriodOrPoint_TS_strArray.GetUpperBound(0) = 1 Then
                                        DT_Time_il = JF_Tools.CTypeTryDefault(Of Date)(TimePeriodOrPoint_TS_strArray(0), #1/1/1900#)
                                        DT_Time_ir = JF_Tools.CTypeTryDefault(Of Date)(TimePeriodOrPoint_TS_strArray(1), #1/1/1900#)
                                        Me.ResultIsTimeSpan = True ' True = Wenn der Zeitplan ein ZeitsBereich bzw. ein Array-Datum ist 
                                        Me.ResultIsDatePoint = False ' True = Wenn das Timeschedule DatumsPunkt-Value ist 
                                        If DT_Time_il <> #1/1/1900# And DT_Time_ir <> #1/1/1900# Then
                                            If DT_Time_il < DT_Time_ir Then ' DT_Time_il<=>DT_Time_ir =°Normale Abfolge
                                                If (TimePointCompare_p.TimeOfDay >= DT_Time_il.TimeOfDay) And _
                                                    (TimePointCompare_p.TimeOfDay <= DT_Time_ir.TimeOfDay) Then
                                                    ' The weekday is taken as it stands when this token
                                                    ' is read. With a WD key in the segment, a REBOOT
                                                    ' token placed before the WD token always sees "not
                                                    ' OK" and never fires.
                                                    If ResultWeekDayOk Then
                                                        JobClientControl_Obj.RebootDo = True
                                                    End If
                                                End If
                                            Else ' DT_Time_il<=> DT_Time_ir = °Besondere Abfolge
                                                If (TimePointCompare_p.TimeOfDay >= DT_Time_il.TimeOfDay) Or _
                                                    (TimePointCompare_p.TimeOfDay <= DT_Time_ir.TimeOfDay) Then
                                                    If ResultWeekDayOk Then
                                                        JobClientControl_Obj.RebootDo = True
                                                    End If
                                                End If
                                            End If

                                        End If

                                    End If
                                    ' ****************************
                                    'Reboot-Verarbeitung 

                                Case Else
                                    ' unbekante Anweisung 
                            End Select
                        End If
                    End If

                    ' Checked after every token. A due reboot alone makes the segment valid, even
                    ' when the time, weekday or date checks fail.
                    Me.ResultScheduldeDateTimeIsValid = (Me.ResultTimeOk And Me.ResultWeekDayOk And Me.ResultDateOk) Or JobClientControl_Obj.RebootDo
                    If Me.ResultScheduldeDateTimeIsValid Then
                        ' With REDO on a time span, a run is allowed only once per slot of
                        ' RedoIntervall counted from the left end of the TS span, using the
                        ' seconds JF_Time_cls.TimeDif_Seconds returns from TS_TimeL_DT.
                        If Me.ResultIsTimeSpan And JobClientControl_Obj.RedoIntervall > 0 Then
                            Dim RedoLastRun_Seconds As Long = JF_Time_cls.TimeDif_Seconds(TS_TimeL_DT, ProcessLastRunStart_DateTime_p)
                            Dim RedoCompare_Seconds As Long = JF_Time_cls.TimeDif_Seconds(TS_TimeL_DT, DateTimeCompare_p)
                            ' Rounds the elapsed seconds down to the start of the current slot.
                            ' Example: interval 600 and 1250 seconds elapsed gives slot 1200.
                            Dim RedoSlot_Seconds As Long = CLng(Math.Floor(RedoCompare_Seconds / JobClientControl_Obj.RedoIntervall) * JobClientControl_Obj.RedoIntervall)
                            ' Continuing the example: a last run at 700 is before slot 1200, so
                            ' the run is allowed; a last run at 1210 is inside the slot, so it is
                            ' not. Exactly on a slot start (1200) is also refused.
                            If RedoSlot_Seconds > RedoLastRun_Seconds And RedoCompare_Seconds > RedoSlot_Seconds Then
                                Me.ResultScheduldeDateTimeIsValid = True
                            Else
                                Me.ResultScheduldeDateTimeIsValid = False
                            End If
                        End If
                        ' Stops reading this segment's tokens once it is valid, or once the REDO
                        ' check rejects it after being valid.
                        Exit For
                    End If

                Next TimeSchedule_Trim_ToUpper_i

            End If

            ' The first valid segment ends the search, and its flags and JobClientControl_Obj
            ' values remain for the caller and the report.
            If Me.ResultScheduldeDateTimeIsValid = True Then
                Exit For
                ' Mit Voraussetzung Zeit+WD+Datum sollte vefügbar = OK zusätzlich REBOOT auch ausführen
            End If

        Next TimeSchedule_strArray_i

        ' ****************************************************************
        ' Work with direkt main-process-loop variables 
        ' ****************************************************************
        If Not Me.ResultScheduldeDateTimeIsValid Then
            ' With nothing valid, no jobs may execute.
            JobClientControl_Obj.JobExecuteMax = 0
            ResultScheduleAnalyseComment.AppendLine("No valid time segment found.")
        End If
        If JobClientControl_Obj.RebootDo Then
            ' A due reboot also sets the job limit to 0, even though the schedule counts as valid.
            JobClientControl_Obj.JobExecuteMax = 0
            ResultScheduleAnalyseComment.AppendLine("Reboot Do")
        End If
        ' ****************************************************************

        Return Me.ResultScheduldeDateTimeIsValid

    End Function

    ''' <summary>
    ''' Overload for callers with no previous run: it passes the 1900 sentinel, so the "last run
    ''' before window" condition holds for any real TP window.
    ''' </summary>
    Function ScheduleString_Valid_by_Time(ByVal TimePointCompare_p As DateTime, ByVal TimeScheduleString_p As String, ByVal TimePointTimeSpann_p As TimeSpan, ByVal TRW_WaitTimeForNextServerConnection_DefaultValue_p As Integer, ByVal TWW_WaitWaitTime_DefaultValue_p As Integer) As Boolean
        Return ScheduleString_Valid_by_Time(TimePointCompare_p:=TimePointCompare_p, ProcessLastRunStart_DateTime_p:=#1/1/1900#, _
                                            TimeScheduleString_p:=TimeScheduleString_p, _
                                            TimePointTimeSpann_p:=TimePointTimeSpann_p, _
                                            TRW_WaitTimeForNextServerConnection_DefaultValue_p:=TRW_WaitTimeForNextServerConnection_DefaultValue_p, _
                                            TWW_WaitWaitTime_DefaultValue_p:=TWW_WaitWaitTime_DefaultValue_p)
    End Function

    ''' <summary>
    ''' True only when the compare time lies in [DT_Left_p, DT_Right_p) and the last run started
    ''' before DT_Left_p. Example: window 04:05 to 04:20, compare 04:07, last run 03:00 gives true;
    ''' a last run at 04:06 gives false, so a window yields one run.
    ''' </summary>
    Function DateTimeCheckIf_Run(ByVal DT_Comp_p As DateTime, ByVal DT_RUNLast_p As DateTime, _
                                 ByVal DT_Left_p As DateTime, _
                                 ByVal DT_Right_p As DateTime) As Boolean
        '************************************************************
        ' Example Schedule-Planing 
        '************************************************************
        ' 1 [*;DA=2011-10-06;WD=*] [*;TD=03:51-04:07;DA=2011-10-06] [*;TP=2011-10-01 04:05]
        ' -> 2011.10.06 um 04:05 laufen lassen
        ' 1 [*;DA=2011-10-06;WD=*] [*;TD=03:51-04:07;DA=2011-10-06] [*;TP=2011-10-01 04:05;TS=2011-10-06 03:54]
        ' ->2011.10.06 03:54-04:05 laufen lassen
        ' 1 [*;DA=2011-10-06;WD=*] [*;TD=03:51-04:07;DA=2011-10-06] [*;TP=2011-10-01 04:05;TS=2011-10-06 04:08]
        ' ->2011.10.06 04:05-04:08 laufen lassen
        ' 1 [*;DA=2011-10-06;WD=*] [*;TD=03:51-04:07;DA=2011-10-06] [*;TP=2011-10-01 04:05;TS=2011-10-06 03:50]
        ' ->2011.10.06 04:05-03:50 laufen lassen
        ' Besondere Zeitplan-Einstellungen 

        If (DT_RUNLast_p < DT_Left_p) _
            And (DT_Comp_p >= DT_Left_p) _
            And (DT_Comp_p < DT_Right_p) Then

            Return True
        End If

        Return False


    End Function

    ''' <summary>
    ''' Answers whether a time point counts as due, from the flags of the last analysis. A time span
    ''' result returns the stored time result at once. Otherwise the scheduled time of day is placed
    ''' on the date of TimePointCompare_Now and compared with the last run and now.
    ''' </summary>
    Function Time_Valid_by_ReferenzDateTime(ByVal ProcessLastRunStart_DateTime As Date, ByVal TimePointCompare_Now As Date, ByVal TimePointOfShedulerDef_DateTime As Date) As Boolean
        ' Ergebnis vorhanden und aktuell gültig 
        If Me.ResultIsTimeSpan Then
            ' For a span, the TS or REBOOT check has already decided, and the given times are not
            ' used.
            Return Me.ResultTimeOk
        End If

        If ProcessLastRunStart_DateTime <> #1/1/1900# Then
            If Me.ResultIsDatePoint Then
                ' A date point adds one tick after placing the time on today's date, which moves
                ' it just past a last run that started exactly at the scheduled moment.
                TimePointOfShedulerDef_DateTime = TimePointCompare_Now.Date().AddTicks(TimePointOfShedulerDef_DateTime.TimeOfDay().Ticks() + 1)
            Else
                TimePointOfShedulerDef_DateTime = TimePointCompare_Now.Date().AddTicks(TimePointOfShedulerDef_DateTime.TimeOfDay().Ticks())
            End If
            If TimePointOfShedulerDef_DateTime <> #1/1/1900# Then

                ' Due when the scheduled moment falls after the last run and not later than now.
                ' Example: scheduled 04:05, last run the previous day, now 04:10 gives true; with
                ' the last run at 04:10 it is no longer after the last run and gives false below.
                If (TimePointOfShedulerDef_DateTime > ProcessLastRunStart_DateTime And TimePointOfShedulerDef_DateTime <= TimePointCompare_Now) Then ' normale Zeitpunktsteuerung
                    Return True
                ElseIf (TimePointOfShedulerDef_DateTime <= ProcessLastRunStart_DateTime And TimePointOfShedulerDef_DateTime <= TimePointCompare_Now) Then
                    Return False
                End If
            End If
            ' Reached when the scheduled moment on today's date is still ahead of now; the answer
            ' then comes from JF_Tools.BooleanTrueFalseToggle applied to
            ' JF_Time_cls.DateTimeCompareByDateHourMin for the last run and now.
            Return JF_Tools.BooleanTrueFalseToggle(JF_Time_cls.DateTimeCompareByDateHourMin(ProcessLastRunStart_DateTime, TimePointCompare_Now, Me.TimePointTimeSpann))

        Else
            ' With no previous run (the sentinel), only the helper comparison of now against the
            ' scheduled time decides.
            Return JF_Tools.BooleanTrueFalseToggle(JF_Time_cls.DateTimeCompareByDateHourMin(TimePointCompare_Now, TimePointOfShedulerDef_DateTime, Me.TimePointTimeSpann))
        End If

    End Function
End Class
End Namespace
