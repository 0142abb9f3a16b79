Namespace VALSALOR.Tools
Public Class JF_Time_cls
    ''' <summary>
    ''' The values are powers of two, but DateTimeF matches single values only; a combined value
    ''' falls through to the default ToString.
    ''' </summary>
    Public Enum DateTimeF_enum
        ToLocalTime = 1
        dd_MM_yy = 2
        dd_MM_yyyy = 4
        dd_MM_yy_hh_mm = 8
        dd_MM_yy_hh_mm_ss = 16
        dd_MM_yyyy_hh_mm = 32
        dd_MM_yyyy_hh_mm_ss = 64
        hh_mm_ss = 128
        hh_mm = 256
    End Enum
    
    ''' <summary>
    ''' '2.1050,2.010 10.01.2012 Differenz mit Millisekunden-Grenze der Differenz
    ''' </summary>
    ''' <param name="DateTime1_p"></param>
    ''' <param name="DateTime2_p"></param>
    ''' <param name="DateTimeMax_msec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DateTimeDiffers(ByVal DateTime1_p As Date?, ByVal DateTime2_p As Date?, ByVal DateTimeMax_msec As Integer) As Boolean
        ' Example: 500 gives a tolerance of half a second.
        Dim TimeSp_lo As TimeSpan
        TimeSp_lo = TimeSpan.FromMilliseconds(DateTimeMax_msec)
        Return DateTimeDiffers(DateTime1_p, DateTime2_p, TimeSp_lo)
    End Function
    ''' <summary>
    ''' '2.1050,2.010 10.01.2012 Differenz mit TimeSpan
    ''' </summary>
    ''' <param name="DateTime1_p"></param>
    ''' <param name="DateTime2_p"></param>
    ''' <param name="DateSpanMax_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DateTimeDiffers(ByVal DateTime1_p As Date?, ByVal DateTime2_p As Date?, ByVal DateSpanMax_p As TimeSpan) As Boolean
        ' Returns True when the values differ, meaning one is Nothing or they are more than
        ' DateSpanMax_p apart. Both Nothing count as equal.
        Dim IstGleich_lo As Boolean = True
        If DateTime1_p Is Nothing And DateTime2_p Is Nothing Then
            'nur wenn beide nicht empty, nich nothing sind, so sind sie gleich
            Return False
        End If
        If DateTime1_p Is Nothing Or DateTime2_p Is Nothing Then Return True

        'wird ein TimeSpan daraus, denn das ist das Zielobjekt!
        Dim DateDiff As TimeSpan = DateTime1_p - DateTime2_p
        ' The tolerance is inclusive and ignores order: 10:00:00.0 against 10:00:00.5 with 500 ms
        ' does not differ, 10:00:00.6 does.
        If System.Math.Abs(DateDiff.Ticks) <= DateSpanMax_p.Ticks Then
            IstGleich_lo = False
        Else
            IstGleich_lo = True
        End If
        Return IstGleich_lo
    End Function

    '''<summary>Time calculation method with Estimation Time and time difference
    '''</summary> 
    '''<param name="EntireN_p">number of all items in this job, must be Long </param>
    '''<param name="CurrentN_p">number of items currently done in job to this time</param>
    '''<param name="StartTime_p">Start Time</param>
    '''<param name="CompareTime_p">Time to measure, end of time, now(), past time...</param>
    '''<param name="PercentDone_r">Double: Parameter optional: percentage of all done is calculated</param>
    '''<param name="DoRunOk_r">bool: (optional output-parameter): if time calculation ok, no error occured</param>
    ''' <returns>(string): with Estimated End Time, the Estimation Duration Time,the press duration time </returns>
    Public Shared Function TimeCalcEstimation_AsString(
        ByVal EntireN_p As Long, ByVal CurrentN_p As Long, ByVal StartTime_p As DateTime,
        ByVal CompareTime_p As DateTime,
        Optional ByRef PercentDone_r As Double = -1,
        Optional ByRef DoRunOk_r As Boolean = True) As String
        Dim Display_lo As String = ""
        Dim etimEnd_lo As DateTime = CDate("1.1.1900")
        DoRunOk_r = True
        Try 'Time calculation
            Dim factor_lo As Double
            ' Long / Long is floating-point division in VB. Example: 250 of 1000 done after 10
            ' minutes gives factor 4, an estimated duration of 40 minutes and an end of start plus
            ' 40 minutes. CurrentN_p = 0 makes the factor infinite or NaN; the tick conversion
            ' then throws and the catch reports failure.
            factor_lo = EntireN_p / CurrentN_p
            Dim EstimationDuration_lo As TimeSpan
            EstimationDuration_lo = New TimeSpan(factor_lo * (CompareTime_p.Subtract(StartTime_p).Ticks))
            etimEnd_lo = StartTime_p + EstimationDuration_lo
            ' A fraction, 0.25 for a quarter, not 0 to 100; the P1 format scales it for display.
            PercentDone_r = CurrentN_p / EntireN_p
            ' CurrentN_p is padded to the digit count of EntireN_p so the counter keeps its width,
            ' e.g. " 250" of 1000.
            Display_lo = String.Format("[{0}/of:{1}({2,6:P1})] Start Time:[{3:g}] etim.End:[~{4:g}] etim.duration:[~{5}]", _
                CurrentN_p.ToString.PadLeft(EntireN_p.ToString.Length), _
                EntireN_p, PercentDone_r, StartTime_p, etimEnd_lo, JF_Time_cls.DurationOfTimeSpann_toStr(EstimationDuration_lo, 6, "0.0", "(", ")"))
        Catch ex As Exception
            Display_lo = "Estimation-time not calulated"
            ' On failure PercentDone_r is -1, DoRunOk_r is False and the returned text is a fixed
            ' notice.
            PercentDone_r = -1
            DoRunOk_r = False
        End Try
        Return Display_lo
    End Function

    ''' <summary>
    ''' Uhrzeit mit Genauigkeit Stunde+Minute vergleichen 
    ''' </summary>
    ''' <param name="DateTimePoint"></param>
    ''' <param name="DateTimeCompare"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DateTimeCompareByHourMin(ByVal DateTimePoint As Date, ByVal DateTimeCompare As Date) As Boolean
        ' Ignores date and seconds: 23:59:05 on one day matches 23:59:50 on any other day.
        Return (DateTimePoint.Hour = DateTimeCompare.Hour And DateTimePoint.Minute = DateTimeCompare.Minute)
    End Function
    Public Shared Function DateTimeCompareByHourMin(ByVal DateTimePoint As Date, ByVal DateTimeComp As Date, ByVal TimeDifMax As TimeSpan) As Boolean
        Dim DateSpan_lo As TimeSpan
        ' Compares only the time of day: True when DateTimeComp is at or up to TimeDifMax after
        ' DateTimePoint. There is no wrap at midnight, so 23:58 against 00:01 gives a negative
        ' span and False.
        DateSpan_lo = DateTimeComp.TimeOfDay - DateTimePoint.TimeOfDay

        Return (DateSpan_lo.Ticks >= 0 And DateSpan_lo.Ticks <= TimeDifMax.Ticks)
    End Function

    '''<summary>compare two datetime values by date, hour and minute
    '''</summary>
    '''<param name="DateTimePoint"></param>
    '''<param name="DateTimeComp"></param>
    '''<returns>
    '''true, points to same date and time by hour and minute ignoring seconds
    '''</returns>
    Public Shared Function DateTimeCompareByDateHourMin(ByVal DateTimePoint As Date, ByVal DateTimeComp As Date) As Boolean
        ' Same calendar date plus the same hour and minute; seconds are ignored.
        Return DateTime.Compare(DateTimePoint.Date, DateTimeComp.Date) = 0 And DateTimeCompareByHourMin(DateTimePoint, DateTimeComp)
    End Function
    Public Shared Function DateTimeCompareByDateHourMin(ByVal DateTimePoint As Date, ByVal DateTimeComp As Date, ByVal TimeDifMax As TimeSpan) As Boolean
        Dim DateSpan_lo As TimeSpan
        ' Uses the full date and time, seconds included, and works in one direction only:
        ' DateTimeComp must not be earlier than DateTimePoint.
        DateSpan_lo = DateTimeComp - DateTimePoint
        Return (DateSpan_lo.Ticks >= 0 And DateSpan_lo.Ticks <= TimeDifMax.Ticks)
    End Function

    '''<summary>
    ''' Time Calculation calculate entire duration time of two datetime values
    ''' </summary>
    ''' <param name="StartDate">datetime value in p/m/y hh:mm:ss t</param>
    ''' <param name="EndDate">datetime value in p/m/y hh:mm:ss t</param>
    ''' <returns>duration as string with unit, e.g. 1.23(sec)</returns>
    ''' <remarks></remarks>
    Public Shared Function DurationTimeResultToMinMilliseconds(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal PadLeft_with As Integer) As String
        ' The format "0.00" is fixed: 90 seconds with width 3 give "1.50(min)".
        Return DurationOfTimeSpann_toStr(EndDate.Subtract(StartDate), PadLeft_with, "0.00", "(", ")")
    End Function

    '''<summary>check whether a point of time lies within a time span after a start point
    '''</summary>
    '''<param name="LeftDTP"></param>
    '''<param name="LeftDTPSpan"></param>
    '''<param name="NowDTP"></param>
    '''<param name="RightRefDTP"></param>
    '''<returns>
    ''' true, if NowDTP is not before LeftDTP and not later than LeftDTP plus LeftDTPSpan
    '''</returns>
    Public Shared Function DateTimeCompareIsInTimeSpan(ByVal LeftDTP As Date, ByVal LeftDTPSpan As TimeSpan, ByVal NowDTP As Date, ByVal RightRefDTP As Date) As Boolean
        Dim DateSpan_lo As TimeSpan
        ' Both ends are inclusive; NowDTP before LeftDTP gives False.
        DateSpan_lo = NowDTP - LeftDTP
        Return (DateSpan_lo.Ticks >= 0 And DateSpan_lo.Ticks <= LeftDTPSpan.Ticks)
    End Function

    ''' <summary>
    ''' convert time to string formatted: xx.xx(sec) good to print mor less one minute
    ''' </summary>
    ''' <param name="TimeSpann_p"></param>
    ''' <param name="PadLeft_with_p"></param>
    ''' <param name="ResultPrintFormat_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DurationOfTimeSpann_toStr(ByVal TimeSpann_p As TimeSpan, Optional ByVal PadLeft_with_p As Integer = 3,
         Optional ByVal ResultPrintFormat_p As String = "0.00", Optional ByVal UnitCharLeft As String = "(", Optional ByVal UnitCharRight As String = ")") As String
        ' The minute and second thresholds are strict: exactly 60 s prints as "60.00(sec)",
        ' exactly 1 s as "1000.00(msec)". Below 1 ms, and for negative spans, the raw tick count
        ' is printed. The decimal separator follows the current culture.
        If TimeSpann_p.TotalMinutes > 1 Then
            Return Format(TimeSpann_p.TotalMinutes, ResultPrintFormat_p).PadLeft(PadLeft_with_p) & UnitCharLeft & "min" & UnitCharRight
        ElseIf TimeSpann_p.TotalSeconds > 1 Then
            Return Format(TimeSpann_p.TotalSeconds, ResultPrintFormat_p).PadLeft(PadLeft_with_p) & UnitCharLeft & "sec" & UnitCharRight
        ElseIf TimeSpann_p.TotalMilliseconds >= 1 Then
            Return Format(TimeSpann_p.TotalMilliseconds, ResultPrintFormat_p).PadLeft(PadLeft_with_p) & UnitCharLeft & "msec" & UnitCharRight
        Else
            Return TimeSpann_p.Ticks.ToString.PadLeft(PadLeft_with_p) & UnitCharLeft & "ticks" & UnitCharRight
        End If
    End Function
    '''<summary>
    ''' Time calculation convert 4 time .date time and convert to String(various formats)
    ''' default: dd.MM.yy hh:mm"
    ''' </summary>
    ''' <param name="DateTime_p"></param>
    ''' <param name="DateTimeFormat_enum_p"></param>
    ''' <returns>formatted local time as string</returns>
    Public Shared Function DateTimeF(ByVal DateTime_p As Date, Optional ByVal DateTimeFormat_enum_p As DateTimeF_enum = DateTimeF_enum.dd_MM_yy_hh_mm) As String
        ' ToLocalTime treats an Unspecified kind as UTC and converts it; a Local value stays
        ' unchanged. Every part below comes from this converted value.
        Dim DTL_ As Date = DateTime_p.ToLocalTime
        Dim dd_ As String = DTL_.Day.ToString("00")
        Dim MM_ As String = DTL_.Month.ToString("00")
        ' The last two digits of the zero-padded four-digit year.
        Dim yy_ As String = DTL_.Year.ToString("0000").Substring(2)
        Dim yyyy_ As String = DTL_.Year.ToString("0000")
        Dim HH_ As String = DTL_.Hour.ToString("00")
        Dim nn_ As String = DTL_.Minute.ToString("00")
        Dim ss_ As String = DTL_.Second.ToString("00")

        Select Case DateTimeFormat_enum_p
            Case DateTimeF_enum.dd_MM_yy
                Return dd_ & "." & MM_ & "." & yy_
            Case DateTimeF_enum.dd_MM_yyyy
                Return dd_ & "." & MM_ & "." & yyyy_
            Case DateTimeF_enum.dd_MM_yy_hh_mm
                Return dd_ & "." & MM_ & "." & yy_ & " " & HH_ & ":" & nn_
            Case DateTimeF_enum.dd_MM_yy_hh_mm_ss
                Return dd_ & "." & MM_ & "." & yy_ & " " & HH_ & ":" & nn_ & ":" & ss_
            Case DateTimeF_enum.dd_MM_yyyy_hh_mm
                Return dd_ & "." & MM_ & "." & yyyy_ & " " & HH_ & ":" & nn_
            Case DateTimeF_enum.dd_MM_yyyy_hh_mm_ss
                Return dd_ & "." & MM_ & "." & yyyy_ & " " & HH_ & ":" & nn_ & ":" & ss_
            Case DateTimeF_enum.hh_mm_ss
                Return HH_ & ":" & nn_ & ":" & ss_
            Case DateTimeF_enum.hh_mm
                Return HH_ & ":" & nn_
            Case DateTimeF_enum.ToLocalTime
                Return DateTime_p.ToLocalTime.ToString
        End Select
        ' Reached for any value not listed above, including combined flags.
        Return DateTime_p.ToLocalTime.ToString
    End Function

    '''<summary> Time calculation convert timevalue to number of seconds
    '''</summary>
    '''<param name="DateTime_p">time value </param>
    ''' <returns>seconds as long</returns>
    Public Shared Function Time_ToSeconds(ByVal DateTime_p As Date) As Long
        ' Ticks count from DateTime.MinValue, so this is seconds since that point, regardless of
        ' Kind.
        Dim NowSpann As New TimeSpan(DateTime_p.Ticks)
        ' TotalSeconds is a Double; the implicit conversion to Long rounds to nearest, with halves
        ' going to even.
        Return NowSpann.TotalSeconds
    End Function

    '''<summary>
    ''' Time calculation calculate difference of two time values in seconds
    '''</summary>
    '''<param name="DateTime1_p"></param>
    '''<param name="DateTime2_p"></param>
    '''<returns>diff in seconds</returns>
    ''' <remarks></remarks>
    Public Shared Function TimeDif_Seconds(ByVal DateTime1_p As Date, ByVal DateTime2_p As Date) As Long
        Dim Time1_num As Long
        Dim Time2_num As Long

        ' Each value is rounded to whole seconds before subtracting: 10:00:00.4 and 10:00:00.6
        ' give 1, not 0.
        Time1_num = Time_ToSeconds(DateTime1_p)
        Time2_num = Time_ToSeconds(DateTime2_p)

        ' Never negative, so the order of the arguments does not matter.
        Dim DiffSec_num As Long = Math.Abs(Time1_num - Time2_num)
        Return DiffSec_num
    End Function

    '''<summary> cut time to predefined time precision
    '''</summary>
    '''<param name="DateTime_p">system time</param>
    '''<param name="DateTimeFormat2_p">Dateformat direct as enum val or several string month/days/hours/min, ...</param>
    '''<returns>time cut to the given precision</returns>
    Public Shared Function DateTimeParse(ByVal DateTime_p As DateTime, ByVal DateTimeFormat2_p As JF_ToolsFile.DateTimeFormat2_enum) As DateTime

        ' A new Date is built from the parts, so lower units are dropped and Kind becomes
        ' Unspecified. Example: 14:37:52.123 with DDMMYYHM gives 14:37:00.000 on the same day.
        Dim DTL_ As DateTime
        Select Case DateTimeFormat2_p
            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYY
                DTL_ = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day)
            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYH
                DTL_ = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day).AddHours(DateTime_p.Hour)
            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHM
                DTL_ = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day).AddHours(DateTime_p.Hour).AddMinutes(DateTime_p.Minute)
            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMS
                DTL_ = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day).AddHours(DateTime_p.Hour).AddMinutes(DateTime_p.Minute).AddSeconds(DateTime_p.Second)
            Case JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHMSMS
                DTL_ = New Date(DateTime_p.Year, DateTime_p.Month, DateTime_p.Day).AddHours(DateTime_p.Hour).AddMinutes(DateTime_p.Minute).AddSeconds(DateTime_p.Second).AddMilliseconds(DateTime_p.Millisecond)
            Case Else
                ' Any other enum value returns the input unchanged, Kind included.
                DTL_ = DateTime_p
        End Select
        Return DTL_
    End Function

End Class
End Namespace
