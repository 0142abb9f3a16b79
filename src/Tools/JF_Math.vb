' Compares lengths against a tolerance: the absolute difference is returned only when it exceeds
' DeviationMax, otherwise 0. So 10.0 and 10.3 give 0.3 with a tolerance of 0.2, but 0 with 0.5.
Option Compare Text

Namespace VALSALOR.Tools
Public Class JF_Math

    Public Shared Function lengthDif(length1 As Double, length2 As Double, DeviationMax As Double) As Double
        If Math.Abs(length1 - length2) > DeviationMax Then
            Return Math.Abs(length1 - length2)
        Else
            Return 0
        End If
    End Function

    Public Shared Function lengthDifBool(length1 As Double, length2 As Double, DeviationMax As Double) As Boolean
        Return lengthDif(length1, length2, DeviationMax) > 0
    End Function

End Class
End Namespace
