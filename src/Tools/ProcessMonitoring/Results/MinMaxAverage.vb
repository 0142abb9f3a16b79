' Summarizes a sequence of Double values as minimum, maximum and running mean in a single pass;
' the structure is marked serializable.
Namespace VALSALOR.Tools.ProcessMonitoring.Results
    <Serializable()> _
        Public Structure MinMaxAverage
        Public Min As Double
        Public Max As Double
        Public Average As Double

        Public Shared Function FromValues(ByVal values As IEnumerable(Of Double)) As MinMaxAverage
            Dim result As New MinMaxAverage
            result.Min = Double.MaxValue
            result.Max = Double.MinValue
            result.Average = 0

            ' Example: the values 2, 4 and 9 give running averages of 2, 3 and 5. An empty
            ' sequence leaves Min at Double.MaxValue, Max at Double.MinValue and Average at 0.
            Dim num As Integer = 0
            For Each val As Double In values
                num += 1

                If val < result.Min Then
                    result.Min = val
                End If
                If val > result.Max Then
                    result.Max = val
                End If

                ' calculate the average incrementally to avoid precision issues
                result.Average += (val - result.Average) / num
            Next

            Return result
        End Function

    End Structure

End Namespace
