' Decides whether a monitored process's averaged memory usage meets an abort condition measured in
' megabytes. The constructor binds a delegate to either the private or the total working-set
' method of the provider, so each check only invokes it with the stored averaging timespan.
' Depending on the mode, the condition holds while usage is below the limit, above it, or within
' plus or minus the limit around a reference value taken on the first check after a reset. The
' remaining overrides supply the name, parameter text and abort reason for the inherited monitor.
Option Strict On

Namespace VALSALOR.Tools.ProcessMonitoring.AbortConditionMonitoring
    Public Class MemoryUsageAbsoluteAbortConditionMonitor
        Inherits ProcessAbortConditionMonitorBase

        Public Enum MeasureMode
            lowerThen
            higherThen
            percentWindow
        End Enum

        Public Enum MemorySet
            privateWorkingSet
            totalWorkingSet
        End Enum

        Private measureMode_lp As MeasureMode
        Private memorySet_lp As MemorySet
        Private usageMb_lp As Double
        ''' <summary>
        ''' Set once in the constructor and never reassigned, so the memory set cannot change after
        ''' construction.
        ''' </summary>
        Private GetMemoryUsageMb As GetMemoryUsageMbDelegate
        Private memoryUsageAveragingTimespan As TimeSpan

        Private Delegate Function GetMemoryUsageMbDelegate(ByVal averagingTimespan As TimeSpan) As Double

        Public Sub New(ByVal processToMonitor As IProcessStateProvider, ByVal measureMode As MeasureMode, ByVal memorySet As MemorySet, ByVal usageMb As Double, ByVal maximumTimespan As TimeSpan, averagingTimespan As TimeSpan)
            MyBase.New(processToMonitor, maximumTimespan, averagingTimespan)
            measureMode_lp = measureMode
            memorySet_lp = memorySet
            usageMb_lp = usageMb
            memoryUsageAveragingTimespan = averagingTimespan

            ' Case Else sends totalWorkingSet, and any value outside the enum, to the total
            ' working-set method.
            Select Case memorySet
                Case MemorySet.privateWorkingSet
                    GetMemoryUsageMb = New GetMemoryUsageMbDelegate(AddressOf processToMonitor.GetPrivateMemoryUsageMb)
                Case Else
                    GetMemoryUsageMb = New GetMemoryUsageMbDelegate(AddressOf processToMonitor.GetTotalMemoryUsageMb)
            End Select
        End Sub

        Protected Overrides Function GetFriendlyName() As String
            Return "Memory Usage"
        End Function

        Protected Overrides Function GetParamsString() As String
            Return String.Format("{0} {1} {2}MB", memorySet_lp, measureMode_lp, usageMb_lp)
        End Function

        Protected Overrides Function GetCurrentMonitorAbortConditionState() As Boolean
            ' A Static local in an instance method is kept per instance between calls; NaN means
            ' no reference has been captured yet.
            Static referenceMemoryUsageInMegabytes As Double = Double.NaN
            Dim currentMemoryUsageInMegabytes As Double = GetMemoryUsageMb.Invoke(memoryUsageAveragingTimespan)

            Select Case measureMode_lp
                Case MeasureMode.lowerThen
                    Return currentMemoryUsageInMegabytes < usageMb_lp
                Case MeasureMode.higherThen
                    Return currentMemoryUsageInMegabytes > usageMb_lp
                Case MeasureMode.percentWindow
                    ' Example with usageMb 10: a first reading of 200 becomes the reference, so
                    ' 195 or 210 returns True. A reading of 215 falls outside 190 to 210, so it
                    ' resets the reference and returns False. The next call then captures its own
                    ' reading as the new reference and returns True.
                    If Double.IsNaN(referenceMemoryUsageInMegabytes) Then
                        referenceMemoryUsageInMegabytes = currentMemoryUsageInMegabytes
                    End If
                    ' Both bounds are inclusive and are absolute megabytes, not a percentage of
                    ' the reference.
                    If currentMemoryUsageInMegabytes >= referenceMemoryUsageInMegabytes - usageMb_lp And currentMemoryUsageInMegabytes <= referenceMemoryUsageInMegabytes + usageMb_lp Then
                        Return True
                    Else
                        referenceMemoryUsageInMegabytes = Double.NaN
                        Return False
                    End If
                Case Else
                    Return False
            End Select
        End Function

        Protected Overrides Function GetAbortReason() As String
            Select Case measureMode_lp
                Case MeasureMode.lowerThen
                    Return String.Format("process memory usage was lower then {0}MB for more then {1} seconds", usageMb_lp, GetAbortConditionTrueTimespan.TotalSeconds)
                Case MeasureMode.higherThen
                    Return String.Format("process memory usage was higher then {0}MB for more then {1} seconds", usageMb_lp, GetAbortConditionTrueTimespan.TotalSeconds)
                Case MeasureMode.percentWindow
                    Return String.Format("process memory usage was within a static percentage window of +/- {0}MB for more then {1} seconds", usageMb_lp, GetAbortConditionTrueTimespan.TotalSeconds)
                Case Else
                    Return "unknown memoryUsage compare mode"
            End Select
        End Function

    End Class
End Namespace
