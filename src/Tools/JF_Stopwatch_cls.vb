' Times one named section with a System.Diagnostics.Stopwatch and records the wall-clock times of
' the last start and stop. Start raises StartChanged before the clock starts, so a subscriber that
' stops watches runs first. The string functions format the elapsed time, and the shared column
' width aligns names across instances.
Option Compare Text

Imports VALSALOR.Tools

Namespace VALSALOR.Tools
Public Class JF_Stopwatch_cls

    Public Delegate Sub StartChangedEventHandler(ByVal Stopwatch_Obj As JF_Stopwatch_cls)
    Private _StopWatch_Obj_lp As Stopwatch
    Private _StartTime As Date
    Private _StopTime As Date
    Private _Name As String
    Public Event StartChanged As StartChangedEventHandler
    ''' <summary>
    ''' Shared by all instances; ResultsPrint in the collection overwrites it, which changes the
    ''' padding of every watch's report line.
    ''' </summary>
    Public Shared PrintInfoCol1With As Integer = 32

    Public Sub New(Name_p As String)
        StopWatch_Obj_lp = New Stopwatch
        StartTime = Nothing
        StopTime = Nothing
        Name = Name_p
        ResetToDefaultValue()
    End Sub

    Public Sub ResetToDefaultValue()
        StopWatch_Obj_lp.Stop()
        StopWatch_Obj_lp.Reset()
    End Sub

    Private Property StopWatch_Obj_lp As Stopwatch
        Get
            Return _StopWatch_Obj_lp
        End Get
        Set(value As Stopwatch)
            _StopWatch_Obj_lp = value
        End Set
    End Property

	Public Property StartTime As Date
		Get
			Return _StartTime
		End Get
		Set(value As Date)
			_StartTime = value
		End Set
	End Property

	Public Property StopTime As Date
		Get
			Return _StopTime
		End Get
		Set(value As Date)
			_StopTime = value
		End Set
	End Property

	Public Property Name As String
		Get
			Return _Name
		End Get
		Set(value As String)
			_Name = value
		End Set
	End Property

	Public Sub Start(Optional TriggerStartChanged As Boolean = True)
        If TriggerStartChanged Then
            ' Raised before StartTime is set and the clock starts, so a handler that stops this
            ' watch does not end the new interval; pass False to start without notifying.
            RaiseEvent StartChanged(Me)
        End If
        StartTime = Now
        StopWatch_Obj_lp.Start()
    End Sub

    Public Sub [Stop]()
        StopTime = Now
        StopWatch_Obj_lp.Stop()
    End Sub

    ''' <summary>
    ''' Stopwatch.Reset also stops the clock, so the watch ends up stopped with zero elapsed time.
    ''' </summary>
    Public Sub Reset()
        StartTime = Nothing
        StopTime = Nothing
        StopWatch_Obj_lp.Reset()
    End Sub

    Public Sub StartReset()
        Reset()
        Start()
    End Sub

	Public ReadOnly Property TimeTicks As Int64
		Get
			Return StopWatch_Obj_lp.Elapsed.Ticks
		End Get
	End Property
    Public ReadOnly Property StopWatchProp As Stopwatch
        Get
            Return StopWatch_Obj_lp
        End Get
    End Property
    Public Function TimeUsed_str() As String

	TimeUsed_str = Name & ":" & JF_Time_cls.DurationOfTimeSpann_toStr(StopWatch_Obj_lp.Elapsed, 3, "0.00", "(", ")")

    End Function

    Public Function TimeElapsed_str() As String
	TimeElapsed_str = JF_Time_cls.DurationOfTimeSpann_toStr(StopWatch_Obj_lp.Elapsed, 3, "0.00", "(", ")")
    End Function

    ''' <summary>
    ''' The share is elapsed ticks divided by TimeSum_Ticks_p as a Double: 25,000,000 of 100,000,000
    ''' ticks prints 2.5 seconds, 10 seconds and 25.00 percent; a zero sum gives NaN or Infinity
    ''' instead of an error.
    ''' </summary>
    Public Function TimeDuraAsProzentAnteil_str(ByVal TimeSum_Ticks_p As Int64) As String
	Return JF_ToolsString.StringPadRight(Name, PrintInfoCol1With, "."c, ": ", "~"c) & String.Format("[{0,9:F4}(sec)/TT:{1:F3}(sec)] [{2,7:P2}]", StopWatch_Obj_lp.Elapsed.TotalSeconds, New TimeSpan(TimeSum_Ticks_p).TotalSeconds, StopWatch_Obj_lp.Elapsed.Ticks / TimeSum_Ticks_p)

    End Function

    Public Overrides Function ToString() As String
	Return TimeUsed_str()
    End Function

End Class
End Namespace
