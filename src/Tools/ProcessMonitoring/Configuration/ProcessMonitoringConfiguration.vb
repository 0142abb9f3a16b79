' Plain settings types that describe which process to watch and which conditions should end it.
' MonitoringSettings holds a ProcessSpecification and TerminationTriggerRules. Those rules own
' CPU, memory and file monitoring groups, each created together with its owner. Unset values are
' marked by defaults such as -1 and TimeSpan.MinValue, and their meaning is left to the code that
' reads them. Only the Cores setter and SetPathWithFileMask do more than store a value.
Namespace VALSALOR.Tools.ProcessMonitoring.Configuration
	Public Class MonitoringSettings

		''' <summary>
		''' Created with the settings, so the specification is never Nothing unless a caller assigns
		''' Nothing.
		''' </summary>
		Private ProcessSpecification_lp As New ProcessSpecification
		Public Property ProcessSpecification() As ProcessSpecification
			Get
				Return ProcessSpecification_lp
			End Get
			Set(ByVal value As ProcessSpecification)
				ProcessSpecification_lp = value
			End Set
		End Property
		Private killChildProcesses_lp As Boolean = False
		Public Property killChildProcesses() As Boolean
			Get
				Return killChildProcesses_lp
			End Get
			Set(ByVal value As Boolean)
				killChildProcesses_lp = value
			End Set
		End Property
		Private simulateProcessTermination_lp As Boolean = False
		Public Property simulateProcessTermination() As Boolean
			Get
				Return simulateProcessTermination_lp
			End Get
			Set(ByVal value As Boolean)
				simulateProcessTermination_lp = value
			End Set
		End Property
		Private TerminationTriggerRules_lp As New TerminationTriggerRules
		Public Property TerminationTriggerRules() As TerminationTriggerRules
			Get
				Return TerminationTriggerRules_lp
			End Get
			Set(ByVal value As TerminationTriggerRules)
				TerminationTriggerRules_lp = value
			End Set
		End Property
	End Class
	Public Class ProcessSpecification
		''' <summary>
		''' Starts at -1, unlike parentProcessId, which starts at 0.
		''' </summary>
		Private ProcessId_lp As Integer = -1
		Public Property ProcessId() As Integer
			Get
				Return ProcessId_lp
			End Get
			Set(ByVal value As Integer)
				ProcessId_lp = value
			End Set
		End Property
		Private ProcessName_lp As String = String.Empty
		Public Property ProcessName() As String
			Get
				Return ProcessName_lp
			End Get
			Set(ByVal value As String)
				ProcessName_lp = value
			End Set
		End Property
		Private parentProcessId_lp As Integer = 0
		Public Property parentProcessId() As Integer
			Get
				Return parentProcessId_lp
			End Get
			Set(ByVal value As Integer)
				parentProcessId_lp = value
			End Set
		End Property
		''' <summary>
		''' TimeSpan.MinValue marks a duration that was never set, here and in the rules below.
		''' </summary>
		Private waitForProcess_lp As TimeSpan = TimeSpan.MinValue
		Public Property waitForProcess() As TimeSpan
			Get
				Return waitForProcess_lp
			End Get
			Set(ByVal value As TimeSpan)
				waitForProcess_lp = value
			End Set
		End Property
	End Class
	Public Class TerminationTriggerRules

		Private runtimeLimit_lp As TimeSpan = TimeSpan.MinValue
		Public Property runtimeLimit() As TimeSpan
			Get
				Return runtimeLimit_lp
			End Get
			Set(ByVal value As TimeSpan)
				runtimeLimit_lp = value
			End Set
		End Property
		Private noRespondingGuiTimespan_lp As TimeSpan = TimeSpan.MinValue
		Public Property noRespondingGuiTimespan() As TimeSpan
			Get
				Return noRespondingGuiTimespan_lp
			End Get
			Set(ByVal value As TimeSpan)
				noRespondingGuiTimespan_lp = value
			End Set
		End Property
		Private CpuUsage_lp As New CpuUsage
		''' <summary>
		''' Read-only: the group is created once with the rules and can be changed member by member
		''' but not replaced.
		''' </summary>
		Public ReadOnly Property CpuUsage() As CpuUsage
			Get
				Return CpuUsage_lp
			End Get
		End Property
		Private MemoryUsage_lp As New MemoryUsage
		Public ReadOnly Property MemoryUsage() As MemoryUsage
			Get
				Return MemoryUsage_lp
			End Get
		End Property
		Private FileMonitoring_lp As New FileMonitoring
		Public ReadOnly Property FileMonitoring() As FileMonitoring
			Get
				Return FileMonitoring_lp
			End Get
		End Property
	End Class
	Public Class CpuUsage
		''' <summary>
		''' Starts at all cores, as the setter makes of 0.
		''' </summary>
		Private Cores_lp As Integer = Environment.ProcessorCount
		Public Property Cores() As Integer
			Get
				Return Cores_lp
			End Get
			Set(ByVal value As Integer)
				' Example on 8 cores: 0 or 12 stores 8, and 4 stores 4. A negative value passes
				' through unchanged.
				If value = 0 OrElse value > Environment.ProcessorCount Then
					Cores_lp = Environment.ProcessorCount
				Else
					Cores_lp = value
				End If
			End Set
		End Property
		''' <summary>
		''' Each threshold pairs a value with its durations. These are public fields, shared with
		''' anyone holding the CpuUsage instance.
		''' </summary>
		Public LowPercent As New UnitsWithTimespan
		Public HighPercent As New UnitsWithTimespan
		Public StaticPercentOffset As New UnitsWithTimespan
		Public ThreadCpuCoreHighPercent As New UnitsWithTimespan
	End Class
	Public Class MemoryUsage
		Public UsePrivateWorkingSet As Boolean
		Public LowMb As New UnitsWithTimespan
		Public HighMb As New UnitsWithTimespan
		Public StaticMbOffset As New UnitsWithTimespan

	End Class
	Public Class UnitsWithTimespan
		''' <summary>
		''' -1 marks an unset value. Both timespans default independently: timespan to zero and
		''' averagingTimespan to MinValue.
		''' </summary>
		Public units As Double = -1
		Public timespan As System.TimeSpan
		Public averagingTimespan As System.TimeSpan = System.TimeSpan.MinValue

	End Class
	Public Class FileMonitoring
		Private IncludingExistingFiles_lp As Boolean
		Public Property IncludingExistingFiles() As Boolean
			Get
				Return IncludingExistingFiles_lp
			End Get
			Set(ByVal value As Boolean)
				IncludingExistingFiles_lp = value
			End Set
		End Property
		Private LastModifiedDateChanges_lp As New FileMonitoringDetails(Of TimeSpan)
		Public ReadOnly Property LastModifiedDateChanges() As FileMonitoringDetails(Of TimeSpan)
			Get
				Return LastModifiedDateChanges_lp
			End Get
		End Property
		Private ContainingText_lp As New FileMonitoringDetails(Of Collections.Generic.IEnumerable(Of String))
		Public ReadOnly Property ContainingText() As FileMonitoringDetails(Of Collections.Generic.IEnumerable(Of String))
			Get
				Return ContainingText_lp
			End Get
		End Property
	End Class
	Public Class FileMonitoringDetails(Of TTriggerData)
		Private Directory_lp As System.IO.DirectoryInfo = Nothing
		Private FileMask_lp As String
		Private TriggerData_lp As TTriggerData

		''' <summary>
		''' Splits "C:\Logs\*.txt" into the directory "C:\Logs" and the mask "*.txt". If that
		''' directory does not exist, nothing changes and the earlier values stay.
		''' </summary>
		Public Sub SetPathWithFileMask(pathWithFileMask As String)

			Try
				Dim filepath As String = IO.Path.GetDirectoryName(pathWithFileMask)
				Dim maskPart As String = IO.Path.GetFileName(pathWithFileMask)
				If IO.Directory.Exists(filepath) Then
					Directory_lp = New IO.DirectoryInfo(filepath)
					FileMask_lp = maskPart
				End If
			Catch ex As Exception
				Directory_lp = Nothing
				FileMask_lp = ""
				TriggerData_lp = Nothing
			End Try
		End Sub
		''' <summary>
		''' Nothing until SetPathWithFileMask has found an existing folder.
		''' </summary>
		Public ReadOnly Property Directory() As System.IO.DirectoryInfo
			Get
				Return Directory_lp
			End Get
		End Property
		Public ReadOnly Property FileMask() As String
			Get
				Return FileMask_lp
			End Get
		End Property
		Public Property TriggerData() As TTriggerData
			Get
				Return TriggerData_lp
			End Get
			Set(ByVal value As TTriggerData)
				TriggerData_lp = value
			End Set
		End Property


	End Class

End Namespace
