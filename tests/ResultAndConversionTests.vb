''' <summary>
''' Checks how the result object builds its summary text, and how the conversion helpers turn
''' strings and database nulls into typed values. The first test builds four separate result
''' objects: one with a message, one with a code, one with an error enum plus text, and one with an
''' exception. It compares each summary. The second test checks that each conversion succeeds on
''' valid input and returns the given default otherwise.
''' </summary>
Public Class ResultAndConversionTests

    <Fact>
    Public Sub J29_ResultMsgEvaluate_ReportsOkCodesErrorsAndExceptions()
        Dim ok As New JF_Return_cls(True)
        ok.ResultMsgAdd("done")
        Assert.Equal("OK Msg:[done]", ok.ResultMsgEvaluate)

        ' A nonzero code alone switches the summary from the OK form to the code form, so 7 gives
        ' ErrCode:[7].
        Dim coded As New JF_Return_cls(True)
        coded.ResultCode = 7
        Assert.Equal("ErrCode:[7]", coded.ResultMsgEvaluate)

        Dim err As New JF_Return_cls(True)
        err.ErrMsg_enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound
        err.ErrMsg = "fnf:x.txt"
        Assert.True(err.ErrUp)
        Assert.Contains("err0101_FileNotFound", err.ResultMsgEvaluate)
        Assert.Contains("fnf:x.txt", err.ResultMsgEvaluate)

        Dim exr As New JF_Return_cls(True)
        exr.Ex = New InvalidOperationException("boom")
        Assert.True(exr.ExUp)
        Assert.Contains("boom", exr.ResultMsgEvaluate)

        ' The warning flag is set before copying, so the copy must carry it along with an
        ' identical summary.
        err.ResultHasWarning = True
        Dim copy = err.Copy()
        Assert.Equal(err.ResultMsgEvaluate, copy.ResultMsgEvaluate)
        Assert.True(copy.ResultHasWarning)
        Assert.Contains("fnf:x.txt", err.ToString)
    End Sub

    <Fact>
    Public Sub J36_ConversionsFollowVisualBasicRulesAndFallBack()
        Dim i As Integer
        Assert.True(JF_Tools.CTypeTry(Of Integer)("5", i))
        Assert.Equal(5, i)
        Dim d As Date
        Assert.True(JF_Tools.CTypeTry(Of Date)("14:50", d))
        Assert.Equal(14, d.Hour)
        Assert.Equal(50, d.Minute)
        Assert.False(JF_Tools.CTypeTry(Of Integer)("abc", i))
        Assert.True(JF_Tools.CTypeTryDefault(Of Boolean)("True", False))
        Assert.Equal(-1, JF_Tools.CTypeTryDefault(Of Integer)("x", -1))
        Assert.False(JF_Tools.BooleanTrueFalseToggle(True))

        Assert.Equal(3, JF_NullValues_NZ.NullValues.Nz(Of Integer)("3", 0))
        Assert.Equal(9, JF_NullValues_NZ.NullValues.Nz(Of Integer)(DBNull.Value, 9))
        Assert.Equal("r", JF_NullValues_NZ.NullValues.Nz(Nothing, "r"))

#Disable Warning BC40000
        ' BC40000 flags use of members marked obsolete; the warning is silenced only around these
        ' calls.
        Assert.Equal(42, JF_Convert.JF_CInt("42"))
        Assert.Equal(-1, JF_Convert.JF_CInt("no", -1))
        Assert.False(JF_Convert.JF_CBool(""))
        Assert.Equal("", JF_Convert.JF_CStr(DBNull.Value))
#Enable Warning BC40000
        Assert.Equal("""a b""", JF_Convert.JF_CParameterValueStr("a b"))
        ' A blank groups thousands and a comma marks the decimals, so '1 234,5' reads as 1234.5;
        ' without a comma, '1 234' reads as 1234.
        Assert.Equal(1234.5, JF_Convert.JF_Val("1 234,5"))
        Assert.Equal(1234.0, JF_Convert.JF_Val("1 234"))
        Assert.Equal(-1.0, JF_Convert.JF_Val("x,y", defaultValueIfConvertDidNotWorked:=-1))
    End Sub

End Class
