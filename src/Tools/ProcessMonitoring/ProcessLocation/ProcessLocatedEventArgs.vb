' Event data carrying the process that was located, set once by the constructor and exposed to
' handlers only through a read-only property.
Namespace VALSALOR.Tools.ProcessMonitoring.ProcessLocation
	Public Class ProcessLocatedEventArgs
		Inherits EventArgs

        Private LocatedProcess_lp As Process
        Public Sub New(ByVal locatedProcess As Process)
            LocatedProcess_lp = locatedProcess
        End Sub
        Public ReadOnly Property LocatedProcess As Process
            Get
                Return LocatedProcess_lp
            End Get
        End Property

    End Class
End Namespace
