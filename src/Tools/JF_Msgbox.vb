' Shows a MsgBox whose title always begins with a fixed application prefix and, when no title is
' given, is taken from the message text. show stores the text, style and title in the properties,
' calls MsgBox with them and keeps the pressed button in MsgBoxResult.
Option Compare Text

Namespace VALSALOR.Tools
''' <summary>
''' MsgBoxTitel:mit Arp= gerfüllt/MsgBoxText:wird begrenzt auf 60 Zeichen
''' Das ErgebnisResultat wird verwendet als :MsgBoxResult
''' </summary>
Public Class JF_Msgbox

	Private ApplTitleStartWith_lp As String
	Private MsgBoxTitel_lp As String
	Private MsgBoxText_lcls As String
	Private MsgBoxStyle_lcls As MsgBoxStyle
	Private MsgBoxResult_lcls As MsgBoxResult

	''' <param name="ApplTitleStartWith_inStr">will be start of title in msgbox
	''' </param>
	Sub New(ApplTitleStartWith_inStr As String)
		MyBase.New()
		Reset()
		ApplTitleStartWith = ApplTitleStartWith_inStr
	End Sub

	Property ApplTitleStartWith As String
		Get
			ApplTitleStartWith = ApplTitleStartWith_lp
		End Get
		Set(value As String)
			ApplTitleStartWith_lp = value
		End Set
	End Property

	Property MsgBoxTitel As String
		Get
			' Reading an empty title fills it with the first 60 characters of the text and keeps
			' that value, so a later text change does not change the title until Reset or a new
			' title is set. Example: prefix "App" and text "A" & vbNewLine & "B" give "App A..
			' ->B".
			If MsgBoxTitel_lp = "" Then MsgBoxTitel_lp = Left(MsgBoxText, 60)
			Return (ApplTitleStartWith & " " & MsgBoxTitel_lp).Replace(vbNewLine, ".. ->")
		End Get
		Set(value As String)
			MsgBoxTitel_lp = value
		End Set
	End Property

	Property MsgBoxText As String
		Get
			Return MsgBoxText_lcls
		End Get
		Set(value As String)
			MsgBoxText_lcls = value
		End Set
	End Property

	Property MsgBoxText_With_Reset As String
		Get
			Return MsgBoxText
		End Get
		Set(value As String)
			Reset()
			MsgBoxText = value
		End Set
	End Property

	Property MsgBoxStyle As MsgBoxStyle
		Get
			Return MsgBoxStyle_lcls
		End Get
		Set(value As MsgBoxStyle)
			MsgBoxStyle_lcls = value
		End Set
	End Property

	Property MsgBoxResult As MsgBoxResult
		Get
			Return MsgBoxResult_lcls
		End Get
		Set(value As MsgBoxResult)
			MsgBoxResult_lcls = value
		End Set
	End Property

	Sub Reset()

		MsgBoxTitel = ""
		MsgBoxText = ""
		MsgBoxStyle = MsgBoxStyle.Information
	End Sub

	''' <summary>
	''' The default style OkOnly replaces the Information style set by Reset, and an empty title
	''' argument makes the title come from the text.
	''' </summary>
	Public Function show(Optional MsgBoxText_instr As String = "", Optional MsgBoxStyle_in As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional MsgBoxTitel_instr As String = "") As MsgBoxResult

		MsgBoxText = MsgBoxText_instr
		MsgBoxTitel = MsgBoxTitel_instr
		MsgBoxStyle = MsgBoxStyle_in

		MsgBoxResult = MsgBox(MsgBoxText, MsgBoxStyle, MsgBoxTitel)
		Return MsgBoxResult

	End Function

End Class
End Namespace
