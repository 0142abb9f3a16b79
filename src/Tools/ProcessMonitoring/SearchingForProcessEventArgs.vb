' Event data carrying a single wait time, set once by the constructor and exposed to handlers only
' as a read-only property.
Namespace VALSALOR.Tools.ProcessMonitoring
	Public Class SearchingForProcessEventArgs
		Inherits EventArgs

        Private WaitTime_lp As TimeSpan
        Sub New(ByVal waitTime As TimeSpan)
            WaitTime_lp = waitTime
        End Sub
        Public ReadOnly Property WaitTime As TimeSpan
            Get
                Return WaitTime_lp
            End Get
        End Property

    End Class
End Namespace
