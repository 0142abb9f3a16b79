' Holds job run settings (execution limit, redo interval, reboot and test flags); the constructor
' applies the defaults through ResetToDefaultValue, which can also be called again later.
Namespace VALSALOR.Tools
Public Class JobClientControl_cls
    Public Sub New()
        ResetToDefaultValue()
    End Sub
    Public Sub ResetToDefaultValue()
        ' Defaults allow a single execution with a zero redo interval.
        JobExecuteMax = 1
        RebootDo = False
        TestModeAktive = False
        RedoIntervall = 0
    End Sub

    Public Property JobExecuteMax As Integer
    Public Property RedoIntervall As Integer
    Public Property RebootDo As Boolean
    Public Property TestModeAktive As Boolean


End Class
End Namespace
