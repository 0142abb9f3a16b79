Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring

    ''' <summary>
    ''' raises a trigger if: the the cpu usage is lower, higher,
    ''' or within a static percentage window for the entire maximumTimespan
    ''' </summary>
    Public Class CpuUsageAbsoluteAbortConditionMonitor
        Inherits ProcessAbortConditionMonitorBase


        ''' <summary>
        ''' lowerThen and higherThen compare each sample to usagePercent as an absolute value.
        ''' percentWindow treats usagePercent as a +/- band around the first sample.
        ''' </summary>
        Public Enum MeasureMode
            lowerThen
            higherThen
            percentWindow
        End Enum
        Private measureMode_lp As MeasureMode
        Private usagePercent_lp As Double

        ''' <summary>
        ''' raises a trigger if: the the cpu usage is lower, higher,
        ''' or within a static percentage window for the entire maximumTimespan
        ''' </summary>
        Public Sub New(ByVal processToMonitor As IProcessStateProvider, ByVal measureMode As MeasureMode, ByVal usagePercent As Double, ByVal maximumTimespan As TimeSpan, ByVal averagingTimespan As TimeSpan)
            MyBase.New(processToMonitor, maximumTimespan, averagingTimespan)
            measureMode_lp = measureMode
            usagePercent_lp = usagePercent
        End Sub


        ''' <summary>
        ''' Specify the name and other information for this specific
        ''' type of monitor
        ''' </summary>
        Protected Overrides Function GetFriendlyName() As String
            Return "CPU Usage"
        End Function
        ''' <summary>
        ''' returns a string containing the params specified
        ''' </summary>
        Protected Overrides Function GetParamsString() As String
            Return String.Format("{0} {1}%", measureMode_lp, usagePercent_lp)
        End Function


        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            'Creates a static content window for the cpu usage,
            'the first check will initialize the window and take
            'the current usage as a point of origin (+/-)
            Static staticUsageCheckBaseNumber As Double = Double.NaN
            ' The Static local belongs to this instance, so each monitor keeps its own window base
            ' across calls.
            Dim currentCpuUsage = processToMonitor.GetCpuUsagePercent
            Select Case measureMode_lp
                Case MeasureMode.lowerThen
                    Return currentCpuUsage < usagePercent_lp
                Case MeasureMode.higherThen
                    Return currentCpuUsage > usagePercent_lp
                Case MeasureMode.percentWindow
                    ' In window mode the first sample becomes the base. With base 40 and
                    ' usagePercent 5, samples from 35 to 45 keep returning True. A sample of 47
                    ' clears the base and returns False, and the sample after it becomes the new
                    ' base.
                    If Double.IsNaN(staticUsageCheckBaseNumber) Then staticUsageCheckBaseNumber = currentCpuUsage
                    If currentCpuUsage >= staticUsageCheckBaseNumber - usagePercent_lp And _
                                  currentCpuUsage <= staticUsageCheckBaseNumber + usagePercent_lp Then
                        'it is still within the static percentage window -> return true!
                        Return True
                    Else
                        staticUsageCheckBaseNumber = Double.NaN
                        Return False
                    End If
                Case Else
                    ' Only reachable for a value cast outside the enum, and that case never
                    ' triggers.
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The reported duration comes from the base class, so the texts match the configured
        ''' timespan.
        ''' </summary>
        Protected Overrides Function GetAbortReason() As String
            Select Case measureMode_lp
                Case MeasureMode.lowerThen
                    Return String.Format("process cpu usage was lower then {0}% for more then {1} seconds", usagePercent_lp, GetAbortConditionTrueTimespan.TotalSeconds)
                Case MeasureMode.higherThen
                    Return String.Format("process cpu usage was higher then {0}% for more then {1} seconds", usagePercent_lp, GetAbortConditionTrueTimespan.TotalSeconds)
                Case MeasureMode.percentWindow
                    Return String.Format("process cpu usage was within a static percentage window of +/- {0}% for more then {1} seconds", usagePercent_lp, GetAbortConditionTrueTimespan.TotalSeconds)
                Case Else
                    Return "unknown cpuUsage compare mode"
            End Select
        End Function
    End Class

End Namespace
