Imports VALSALOR.Tools.ProcessMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
Imports VALSALOR.Tools.ProcessMonitoring.Configuration

Namespace VALSALOR.Tools.ProcessMonitoring
	''' <summary>
	''' Hands event handlers a process to be killed, with two flags that are fixed at construction
	''' and read-only afterwards.
	''' </summary>
	Public Class KillingProcessEventArgs
		Inherits EventArgs

		''' <summary>
		''' Both flags default to False, so passing only the process reports neither child processes
		''' nor simulation.
		''' </summary>
		Public Sub New(process As Process, Optional includingChildProcesses As Boolean = False, Optional simulateKilling As Boolean = False)
			' The reference is stored as given, so handlers see the same Process object the raiser
			' holds, and Nothing is not rejected.
			Process_LP = process
			IncludingChildProcesses_LP = includingChildProcesses
			SimulateKilling_LP = simulateKilling
		End Sub
		Private Process_LP As Process
		Public ReadOnly Property Process() As Process
			Get
				Return Process_LP
			End Get
		End Property
		Private IncludingChildProcesses_LP As Boolean
		Public ReadOnly Property IncludingChildProcesses() As Boolean
			Get
				Return IncludingChildProcesses_LP
			End Get
		End Property
		''' <summary>
		''' The simulation request is only recorded here; nothing in this class acts on it, so its
		''' meaning is left to the code that raises or handles the event.
		''' </summary>
		Private SimulateKilling_LP As Boolean
		Public ReadOnly Property SimulateKilling() As Boolean
			Get
				Return SimulateKilling_LP
			End Get
		End Property

	End Class
End Namespace
