Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
	''' <summary>
	''' Immutable: all values are fixed in the constructor and exposed read-only.
	''' </summary>
	Public Class AbortConditionMonitorTriggeredEventArgs
		Inherits System.EventArgs

		''' <summary>
		''' Each argument is stored exactly as passed, with no check for Nothing or empty text, so
		''' the read-only properties hand back whatever the raiser supplied.
		''' </summary>
		Public Sub New(conditionIsMet As Boolean, sourceFriendlyName As String, sourceMonitoringConditions As String)
			conditionIsMet_Lp = conditionIsMet
			SourceFriendlyName_lp = sourceFriendlyName
			SourceMonitoringConditions_lp = sourceMonitoringConditions
		End Sub
		Private conditionIsMet_Lp As Boolean
		Public ReadOnly Property ConditionIsMet() As Boolean
			Get
				Return conditionIsMet_Lp
			End Get
		End Property
		Private SourceFriendlyName_lp As String
		Public ReadOnly Property SourceFriendlyName() As String
			Get
				Return SourceFriendlyName_lp
			End Get
		End Property
		Private SourceMonitoringConditions_lp As String
		Public ReadOnly Property SourceMonitoringConditions() As String
			Get
				Return SourceMonitoringConditions_lp
			End Get
		End Property
	End Class

	''' <summary>
	''' Adds no members to System.EventArgs, so an instance carries nothing beyond the fact that the
	''' event was raised.
	''' </summary>
	Public Class ProcessMonitoringStartedEventArgs
		Inherits System.EventArgs


	End Class
End Namespace
