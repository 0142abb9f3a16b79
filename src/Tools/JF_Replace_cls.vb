' Rewrites a string by applying a list of search-and-replace rules in list order, each rule
' working on the result of the one before. Each ReplaceRule_cls holds the search text, the
' replacement, an active flag and a description, and starts active with empty strings.
Option Compare Text

Namespace VALSALOR.Tools
Public Class JF_Replace_cls

    Public Sub New()
	ResetToDefaultValue()
    End Sub
    ''' <summary>
    ''' The caller's list object itself becomes ReplaceRules, so a later ResetToDefaultValue clears
    ''' the caller's list as well.
    ''' </summary>
    Public Sub New(ReplaceRules_p As List(Of ReplaceRule_cls))
	Me.New
	Me.ReplaceRules = ReplaceRules_p
    End Sub
    Public Sub ResetToDefaultValue()
	ReplaceRules.Clear()
    End Sub
    Property ReplaceRules As New List(Of ReplaceRule_cls)
    Public Function ReplaceExecute(String_p As String) As String
	For Each row In ReplaceRules
	    ' A rule is skipped when the input already starts with its replacement: with "abc" to "x",
	    ' "abc" becomes "x" but "xabc" stays. And evaluates every operand, so a non-empty
	    ' ReplToStr needs String_p not to be Nothing, even for inactive rules.
	    With row
		' The comparison ignores case. An empty ReplToStr deletes ReplFromStr, and a rule with an
		' empty ReplFromStr has nothing to replace and is skipped.
		If .Active And .ReplFromStr <> "" And (.ReplToStr = "" OrElse Not String_p.ToUpper.StartsWith(.ReplToStr.ToUpper)) Then
		    ' String.Replace is ordinal and case-sensitive, regardless of Option Compare Text.
		    String_p = String_p.Replace(.ReplFromStr, .ReplToStr)
		End If
	    End With
	Next
	Return String_p
    End Function
    Class ReplaceRule_cls
	Private _Active As Boolean
	Private _Description As String
	Private _ReplFromStr As String
	Private _ReplToStr As String

	Sub New()
	    ResetToDefaultValue()
	End Sub
	Public Sub ResetToDefaultValue()
	    Active = True
	    ReplFromStr = ""
	    ReplToStr = ""
	    Description = ""

	End Sub
	Public Property Active() As Boolean
	    Get
		Return _Active
	    End Get
	    Set(value As Boolean)
		_Active = value
	    End Set
	End Property

	Public Property Description() As String
	    Get
		Return _Description
	    End Get
	    Set(value As String)
		_Description = value
	    End Set
	End Property

	Public Property ReplFromStr() As String
	    Get
		Return _ReplFromStr
	    End Get
	    Set(value As String)
		_ReplFromStr = value
	    End Set
	End Property
	Public Property ReplToStr() As String
	    Get
		Return _ReplToStr
	    End Get
	    Set(value As String)
		_ReplToStr = value
	    End Set
	End Property

	Overrides Function ToString() As String
	    Return String.Format("Act:{0}/Desc:{1}/Repl:'{2}'>'{3}'", Active, Description, ReplFromStr, ReplToStr)
	End Function
    End Class
End Class
End Namespace
