' Keeps a list of named stopwatches and reports their times and shares of the total. Every added
' watch gets StopAll as its StartChanged handler, so starting any watch with the event first stops
' all watches in the list. ResultsPrint sums the times, widens the name column and writes one line
' per watch.
Option Compare Text

Imports VALSALOR.Tools
Imports System.Math

Namespace VALSALOR.Tools
Public Class JF_Stopwatchs_cls
    Implements IDisposable

    Private StopWatch_Objs As New List(Of JF_Stopwatch_cls)
    ''' <summary>
    ''' Used as the loop variable by every loop here, including StopAll running inside StartAll
    ''' through the event; the list enumerator drives each loop, so this does not change which
    ''' watches are visited.
    ''' </summary>
    Private stopWatch As JF_Stopwatch_cls
	Private Title_lp As String = "Stopwatches"
	Property Title As String
		Get
			Return "Perf: " & Title_lp
		End Get
		Set(value As String)
			Title_lp = value
		End Set
	End Property
	Property ProcessCurTitleDetails As String = ""
    Public Sub New(Titel_p As String)
	Me.New
	Me.Title = Titel_p
    End Sub
    Public Sub New()
    ResetToDefaultValue()
    End Sub
    Public Sub ResetToDefaultValue()
	For Each stopWatch In StopWatch_Objs
	    stopWatch.ResetToDefaultValue()
	Next
    End Sub

    Public Function AddNewStopWatch(name As String) As JF_Stopwatch_cls
	AddNewStopWatch = New JF_Stopwatch_cls(name)
	StopWatch_Objs.Add(AddNewStopWatch)
	AddHandler AddNewStopWatch.StartChanged, AddressOf StopAll
    End Function

    Public Function AddStopWatch(Stopwatch_p As JF_Stopwatch_cls) As JF_Stopwatch_cls
	StopWatch_Objs.Add(Stopwatch_p)
	AddHandler Stopwatch_p.StartChanged, AddressOf StopAll
	Return Stopwatch_p
    End Function

    ''' <summary>
    ''' Each Start raises StartChanged, which stops every watch, so after the loop only the last
    ''' watch in the list is running.
    ''' </summary>
    Public Sub StartAll()
	For Each stopWatch In StopWatch_Objs
	    stopWatch.Start(True)
	Next
    End Sub

    Public Sub StopAll()
	For Each stopWatch In StopWatch_Objs
	    stopWatch.Stop()
	Next
    End Sub

    Public Sub ResetAll()
	For Each stopWatch In StopWatch_Objs
	    stopWatch.Reset()
	Next
    End Sub

    Public Function ResultsPrint(Optional PrintStopWatchInfos_IfTimeTickesGEQ_p As Int64 = -1, Optional ByVal PrintInfoCol1With_p As Int32 = 32) As String
	Dim Result_str As String = ""
	Dim TotalTicks As Int64 = 0

	For Each stopWatch In StopWatch_Objs
	    ' Only watches with more ticks than the threshold count; the default -1 also includes
	    ' watches that never ran.
	    If stopWatch.TimeTicks > PrintStopWatchInfos_IfTimeTickesGEQ_p Then
		TotalTicks += stopWatch.TimeTicks

	    End If
	Next

	' Example: width 32 and a 35-character name give 38.
	For Each stopWatch In StopWatch_Objs
	    PrintInfoCol1With_p = Max(PrintInfoCol1With_p, stopWatch.Name.Length + 3)    ' store max length for names
	Next

	If ProcessCurTitleDetails <> "" Then
	    Result_str = JF_ToolsString.StringPadRight(Title, JF_Stopwatch_cls.PrintInfoCol1With, "."c, ": ", "~"c) &
			ProcessCurTitleDetails.Replace(vbNewLine, vbNewLine & StrDup(JF_Stopwatch_cls.PrintInfoCol1With, " "c)) & vbNewLine &
			JF_ToolsString.StringPadRight("Date Time", JF_Stopwatch_cls.PrintInfoCol1With, "."c, ": ", "~"c) & Now.ToString
	Else
	    Result_str = JF_ToolsString.StringPadRight(Title, JF_Stopwatch_cls.PrintInfoCol1With, "."c, ": ", "~"c) & Now.ToString
	End If


	' Set after the header is built, so the title lines use the previous shared width and the
	' watch lines the new one.
	JF_Stopwatch_cls.PrintInfoCol1With = PrintInfoCol1With_p

	For Each stopWatch In StopWatch_Objs
	    If stopWatch.TimeTicks > PrintStopWatchInfos_IfTimeTickesGEQ_p Then
		Result_str &= vbCrLf & stopWatch.TimeDuraAsProzentAnteil_str(TotalTicks)

	    End If
	Next
	Result_str &= vbCrLf & JF_ToolsString.StringPadRight("Total Time (TT)", JF_Stopwatch_cls.PrintInfoCol1With, "."c, ": ", "~"c) & String.Format("[{0,9:F4}(sec)]", New TimeSpan(TotalTicks).TotalSeconds)

	Return Result_str & vbCrLf

    End Function

    Public Overrides Function ToString() As String
	Return ResultsPrint()
    End Function

    ''' <summary>
    ''' Only suppresses finalization; the watches and their handlers stay in place.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
	GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
