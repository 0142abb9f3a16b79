Option Compare Text

Imports System.Text.RegularExpressions
Imports System.Text

Namespace VALSALOR.Tools
  ''' <summary>
  ''' Option Compare Text makes every =, &lt;&gt; and Like in this module ignore case.
  ''' </summary>
  Public Module JF_ToolsString

#Region "StringParse"

    Public Enum StringParse_enum
      Left
      Right
    End Enum

    Private Const JFLIBgstrSep As String = ";"
#End Region

#Region "String"
    ''' <summary>
    ''' Two Nothing values compare equal; Nothing never equals a non-null string.
    ''' </summary>
    Public Function StringEqualsIgnoringCase(s1 As String, s2 As String) As Boolean
      Return (String.Compare(s1, s2, StringComparison.InvariantCultureIgnoreCase) = 0)
    End Function
    Public Function StringAddvbcrlf(StringIn1 As String, StringIn2 As String) As String
      'Rückgabe: StringIn1 & {vbcrlf wenn beide ungleich ""} & Stringin2
      Return StringAddWithSepIfElementNotEmpty(StringIn1, StringIn2, vbCrLf)
    End Function

    Public Function StringEmpty(str1_p As String, str2_If_str1_is_empty_p As String) As String
      'Rückgabe: str1_p, wenn nicht empty; sonst str2_If_str1_is_empty_p
      If str1_p = "" Then Return str2_If_str1_is_empty_p Else Return str1_p
    End Function

    ''' <summary>
    ''' ("a","b") gives "a;b"; ("","b") gives "b"; ("a","") gives "a". A Nothing argument counts as
    ''' "" because VB string comparison treats them alike.
    ''' </summary>
    Public Function StringAddWithSepIfElementNotEmpty(str1_p As String, str2_p As String, Optional sep_p As String = JFLIBgstrSep) As String
      'Rückgabe als beide Teile nicht "" : str1_p + sep_p + str2_p
      'als eines von beiden "": sonst str1_p + str2_p
      If Not (str1_p = "") And Not (str2_p = "") Then
        Return str1_p + sep_p + str2_p
      ElseIf Not str2_p = "" Then
        Return str2_p
      Else
        Return str1_p
      End If
    End Function

    ''' <summary>
    ''' Contains is an ordinal, case-sensitive check, unlike the Text comparisons elsewhere in this
    ''' module. An empty str2_p always counts as contained.
    ''' </summary>
    Public Function StringAddIfNotContained(str1_p As String, str2_p As String, Optional sep_p As String = "") As String
      'füge str2_p mit sep_p hinzu, wenn str2_p in str1_p noch nicht enthalten ist
      If str1_p.Contains(str2_p) Then Return str1_p Else Return StringAddWithSepIfElementNotEmpty(str1_p, str2_p, sep_p)
    End Function

    Public Function StringAddIfNotEmpty(ByVal StringToAddBeginIfNotEmpty As String, ByVal StringCheckIfEmpty As String, ByVal StringToAddEndIfNotEmpty As String) As String
      'Rückgabe: StringToAddBeginIfNotEmpty & StringCheckIfEmpty & StringToAddEndIfNotEmpty, if StringCheckIfEmpty is not "" else ""
      If StringCheckIfEmpty <> "" Then
        Return StringToAddBeginIfNotEmpty & StringCheckIfEmpty & StringToAddEndIfNotEmpty
      Else
        Return ""
      End If
    End Function
    Public Function StringAddIfNotEmpty(ByVal StringCheckIfEmpty As String, Optional ByVal StringToReturnAlternative As String = "") As String
      'Rückgabe: StringToReturnAlternative (oder StringCheckIfEmpty, wenn StringToReturnAlternative "" ist) if StringCheckIfEmpty is not "" else ""
      If StringCheckIfEmpty <> "" Then
        If StringToReturnAlternative <> "" Then
          Return StringToReturnAlternative
        Else
          Return StringCheckIfEmpty
        End If
      Else
        Return ""
      End If
    End Function

    Public Function DoubleGetNachKommaStellen(ByVal doub_p As Double) As Integer
      'Returns: Anz. Stellen die nach dem Komma stehen.
      Dim DoubleText As String = Format(doub_p, "")
      Dim CommaPos As Integer = InStr(DoubleText, Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)
      Return If(CommaPos = 0, 0, Len(DoubleText) - CommaPos)
    End Function
    ''' <summary>
    ''' Unknown variables stay in the text unchanged.
    ''' </summary>
    Public Function StringEnvironValuesGet(ByVal String_p As String) As String
      'Return: String mit aufgelösten Umgebungsvariablen ("%ProgramFiles%\...")
      StringEnvironValuesGet = Environment.ExpandEnvironmentVariables(String_p)
    End Function
    ''' <summary>
    ''' Example "a(b(c)d)e" with "(" and ")": first "(" is at 2, last ")" is at 8, length 8-2-1=5,
    ''' result "b(c)d". If the right delimiter comes before the left one, the result is "".
    ''' </summary>
    Public Function StringFindNextWordBetweenCharLR(ByVal str_p As String, ByVal strCharBetweenL_p As String, ByVal strCharBetweenR_p As String) As String
      'findet String, der zwischen dem ersten strCharBetweenL_p und dem letzten strCharBetweenR_p eingeschlossen ist
      Dim strtmp As String
      Dim lngIStart_p As Integer
      Dim lngIFind_p As Integer
      Dim lngNMax_p As Integer

      lngIStart_p = InStr(1, str_p, strCharBetweenL_p, CompareMethod.Text)
      lngIFind_p = InStrRev(str_p, strCharBetweenR_p, , CompareMethod.Text)
      lngNMax_p = Math.Max(lngIFind_p - lngIStart_p - 1, 0)
      ' Without this line, a missing left delimiter would start Mid at 1 and return text from the
      ' start of the string.
      If lngIStart_p = 0 Then
        lngNMax_p = 0
      End If
      strtmp = Mid(str_p, lngIStart_p + 1, lngNMax_p)

      Return strtmp
    End Function

    ''' <summary>
    ''' Each step compares a single character, so only a one-character delimiter can match. If the
    ''' left delimiter is missing, the result is "".
    ''' </summary>
    Public Function StringFindNextWordBetweenChar(ByVal str_p As String, ByVal strCharBetweenL_p As String, ByVal strCharBetweenR_p As String, Optional ByVal Start_p As Integer = 1, Optional ByVal NMax_p As Integer = 0) As String
      'Übergabe: str_p: zu prüfende String; strCharBetweenL_p: Char links von String; strCharBetweenR_p: Char rechts von String; Start_p: Startposition in str_P; NMax_p: Maximales Ende in str_p
      'Rückgabewert: erster String zwischen zwei Characters
      '-------------------------------------------------------------------------------
      Dim tmpStr As String
      Dim i As Integer

      ' Inits.
      ' NMax_p vorbelegen
      If (NMax_p = 0) Then NMax_p = Len(str_p)

      ' geh zur ersten stelle bis die gefunden ist oder bis die Maximal StringLänge erreicht ist
      Do While (strCharBetweenL_p <> Mid(str_p, Start_p, 1)) And (Start_p <= NMax_p)
        Start_p = Start_p + 1
      Loop
      ' erste Stelle die nicht strCharBetweenL_p ist.
      Start_p = Start_p + 1
      '
      i = Start_p
      ' geh zur ersten stelle bis die gefunden ist oder bis die Maximal StringLänge erreicht ist
      Do While (strCharBetweenR_p <> Mid(str_p, i, 1)) And (i <= NMax_p)
        i = i + 1
      Loop

      ' An empty right delimiter matches only past NMax_p, so the rest of the text is returned:
      ' Str(3.25) after "." gives "25".
      If Mid(str_p, i, 1) = strCharBetweenR_p Or strCharBetweenR_p = "" Then
        tmpStr = Mid(str_p, Start_p, i - Start_p)
      Else
        tmpStr = ""
      End If
      Return tmpStr
    End Function
    ''' <summary>
    ''' The default is returned only when the word is missing. A word found at the very end gives
    ''' "", not the default. The search ignores case.
    ''' </summary>
    Public Function StringTrimOnWordL(ByVal str_p As String, ByVal TrimLOnWord_p As String, Optional ByVal strDefaultIfResultIsEmpty_p As String = "") As String
      'gibt String nach dem ersten Auftauchen von TrimLOnWord_p, 
      'oder strDefaultIfResultIsEmpty_p als Default, wenn TrimLOnWord_p nicht gefunden wird zurück
      Dim intPosFound As Integer

      intPosFound = InStr(str_p, TrimLOnWord_p, CompareMethod.Text)
      If intPosFound > 0 Then
        intPosFound = intPosFound + Len(TrimLOnWord_p)
        Return Mid(str_p, intPosFound)
      Else
        Return strDefaultIfResultIsEmpty_p
      End If
    End Function
    ''' <summary>
    ''' "a=b=c" split on "=" gives "a" for Left and "c" for Right. Fewer than two parts, or an empty
    ''' chosen part, gives the default.
    ''' </summary>
    Public Function StringParse_StrPart(ByVal str_p As String, ByVal StringParse_enum_p As StringParse_enum, ByVal strDefaultIfResultIsEmpty_p As String, ByVal ParamArray SplitStr_args() As String) As String
      'gibt den linken oder rechten Teil zurück, der beim Zerteilen des str_p entsteht, falls mindestens 2 Teile vorhanden sind.
      Dim StringParse_result As String = ""

      Dim SplitStrResult_() As String = str_p.Split(SplitStr_args, StringSplitOptions.None)
      If SplitStrResult_.Length > 1 Then
        If StringParse_enum_p = StringParse_enum.Left Then
          StringParse_result = SplitStrResult_(0)
        Else
          StringParse_result = SplitStrResult_(SplitStrResult_.Length - 1)
        End If
      End If
      If StringParse_result.Equals("") Then StringParse_result = strDefaultIfResultIsEmpty_p

      Return StringParse_result
    End Function
    <Obsolete("StringParseParam ist ersetzt durch StringParamParseValue. 6.10.2011/M.Muster")>
    Public Function StringParseParam(ByVal ParseFromString_p As String, ByVal ParamStr_p As String, Optional ByVal SignensLR_p As Char = "'"c) As String
      'gibt String zurück in einer String ab einem bestimmten Wort z.B. "PARAM_P ='...' "
      Return StringFindNextWordBetweenChar(StringTrimOnWordL(ParseFromString_p, ParamStr_p), SignensLR_p, SignensLR_p)
    End Function
    ''' <summary>
    ''' Example "-p1 ""x y.txt"" -p2 z" with "-p1" gives x y.txt. A quote or apostrophe after the
    ''' name selects that delimiter; otherwise the value ends at the first blank.
    ''' </summary>
    Public Function StringParamParseValue(ByVal ParametersString_p As String, ByVal Param_p As String, ByVal ValueIfResultIsEmpty As String, Optional ReturnWithBackets As Boolean = False) As String
      'gibt eine String zurück in ParametersString_p abhängig von einem bestimmten Wortparameter, z.B. "-param1 == ""dateiname.txt"" -param2 == dateiname.txt"; es wird versucht abhängig vom Signenn " oder ' ggf empty-Space den Dateinamen zu finden
      'In Param_p steht der Parameter;
      'Return: Wert des Parameters
      'Return: ValueIfResultIsEmpty, wenn kein Wert gefunden wurde
      Dim strValue As String = ""
      Dim SignensLR_p As Char = " "c
      Dim POfParam As String

      ' Teilstring ab Param_p
      POfParam = StringTrimOnWordL(ParametersString_p, Param_p)

      ' Entscheide über Signens-Typ (' or " or ...)
      If POfParam.Trim.StartsWith(ControlChars.Quote) Then SignensLR_p = ControlChars.Quote
      If POfParam.Trim.StartsWith("'") Then SignensLR_p = "'"c
      If SignensLR_p = " "c Then
        ' The blanks before the value are skipped, so "-p2 z" gives "z"; "-p2=z" gives "=z".
        strValue = POfParam.TrimStart().Split(" "c)(0)
      Else
        strValue = StringFindNextWordBetweenChar(POfParam, SignensLR_p, SignensLR_p)
      End If
      If strValue = "" Then
        strValue = ValueIfResultIsEmpty
      ElseIf ReturnWithBackets Then
        ' Blank-delimited values and ValueIfResultIsEmpty are never wrapped in delimiters.
        If Not SignensLR_p = " "c Then
          strValue = SignensLR_p & strValue & SignensLR_p
        End If
      End If

      Return strValue
    End Function

    ''' <summary>
    ''' Searching the reversed text finds the last occurrence. For "a;b;c" with ";": reversed hit at
    ''' 2, 5-2-1+1=3, result "a;b".
    ''' </summary>
    Public Function StringTrimOnWordR(ByVal str_p As String, ByVal strStartTrimOnWord_p As String, Optional ByVal strDefaultIfResultIsEmpty_p As String = "") As String
      'gibt String beginnend bis zum letzten Auftauchen von strStartTrimOnWord_p, sonst strDefaultIfResultIsEmpty_p als Default.
      Dim intPosFound As Integer

      intPosFound = InStr(StrReverse(str_p), StrReverse(strStartTrimOnWord_p), CompareMethod.Text)
      If intPosFound > 0 Then
        intPosFound = Len(str_p) - intPosFound - Len(strStartTrimOnWord_p) + 1
        Return Left(str_p, intPosFound)
      Else
        Return strDefaultIfResultIsEmpty_p
      End If
    End Function

    ''' <summary>
    ''' The search always starts at the first strWordL_p. An empty strWordR_p means the same word
    ''' closes the part. Example "x[a]y" with "[" and "]" gives "a".
    ''' </summary>
    Public Function StringFindNextWordBetweenWord(ByVal str_p As String, ByVal strWordL_p As String, Optional strWordR_p As String = "", Optional ByVal lngIStart_p As Integer = 1, Optional ByVal lngNMax_p As Integer = 0, Optional ByVal strDefault_p As String = "") As String
      'String zwischen zwei Worten
      Dim strtmp As String
      Dim lngNMax_p2 As Integer

      If strWordR_p = "" Then strWordR_p = strWordL_p

      lngIStart_p = InStr(str_p, strWordL_p, CompareMethod.Text)
      If lngIStart_p > 0 Then
        lngIStart_p = lngIStart_p + Len(strWordL_p)
        lngNMax_p2 = (InStr(lngIStart_p, str_p, strWordR_p, CompareMethod.Text))
        ' If the right word is missing, the part runs to the end of the text.
        If lngIStart_p > 0 And lngNMax_p2 = 0 Then lngNMax_p2 = Len(str_p) + 1
        strtmp = Mid(str_p, lngIStart_p, Math.Max(lngNMax_p2 - lngIStart_p, 0))
      Else
        strtmp = strDefault_p
      End If

      Return strtmp
    End Function
    '---------------------------------------------------------------------------------------
    Public Function StringIsStringInString(ByVal str_p As String, ByVal strSearch_p As String) As Boolean
      'Returns true,if strSearch in str_p
      If InStr(str_p, strSearch_p, CompareMethod.Text) > 0 Then
        Return True
      Else
        Return False
      End If
    End Function

    Public Function StringIsStringRemarked(ByVal str_p As String) As Boolean
      'gibt true zurück, falls str_p ";","Rem","'","\\" oder "" als erstesWort enthält
      Dim bolReturn As Boolean = False
      Dim str2 As String = Trim(str_p)

      If Left(str2, 1) = ";" Or Left(str2, 1) = "'" Or UCase(Left(str2, 3)) = "REM" Or UCase(Left(str2, 2)) = "\\" Or str2 = "" Then
        bolReturn = True
      End If

      Return bolReturn
    End Function

    ''' <summary>
    ''' Only one level of collapsing is done; see the two loops below.
    ''' </summary>
    Public Function StringReplaceMultipleCharsWithOneChar(ByVal strIn_p As String, ByVal multipleChar_p As Char, ByVal charReplace_p As Char) As String
      'ersetzt mehrfach vorkommende gleiche Characters multipleChar_p (z.B. "''String1''String2'...'''Stringn'") durch charReplace_p

      While strIn_p.Contains(multipleChar_p & multipleChar_p & multipleChar_p)
        strIn_p = strIn_p.Replace(multipleChar_p & multipleChar_p & multipleChar_p, multipleChar_p & multipleChar_p)
      End While

      ' After the first loop every run of two or more is exactly two, so each run becomes one
      ' charReplace_p and a single character stays. Example with ''' and ':' : "'''x''y'" →
      ' ":x:y'".
      While strIn_p.Contains(multipleChar_p & multipleChar_p)
        strIn_p = strIn_p.Replace(multipleChar_p & multipleChar_p, charReplace_p)
      End While
      Return strIn_p
    End Function

    Public Function StringRemoveMultipleChars(ByVal str_p As String, ByVal char_p As Char) As String
      'gibt str zurück, in dem "cc" durch "c" ersetzt wird
      While str_p.Contains(char_p & char_p)
        str_p = str_p.Replace(char_p & char_p, char_p)
      End While
      Return str_p
    End Function

    ''' <summary>
    ''' Entries are applied in list order, so an earlier replacement can create text that a later
    ''' entry then replaces. String.Replace throws on an empty entry.
    ''' </summary>
    Public Function StringReplaceMultiple(ByVal str_p As String, ByVal strReplaceList_p As String(), ByVal strReplaceWith_p As String) As String
      'ersetze alle Strings in strReplaceList_p in str_p durch strReplaceWith_p
      If strReplaceList_p Is Nothing Then Return str_p
      For Each strToReplace As String In strReplaceList_p
        str_p = str_p.Replace(strToReplace, strReplaceWith_p)
      Next
      Return str_p
    End Function

    ' ersetzt einen bestimmten String durch einen anderen, solange bis dieser nicht mehr vorhanden ist
    Public Function StringReplaceAllStringParst(ByVal str_p As String, ByVal varStrReplaceTo_p As String, ByVal varStrReplaceBy As String, Optional ByVal bolOnlyFirst_p As Boolean = False, Optional ByVal CompareMethod_p As CompareMethod = CompareMethod.Text) As String
      Dim intIFind As Integer
      Dim strFind_p As String
      Dim strRueck As String
      Dim intNLeft As Integer
      Dim intNRepBy As Integer

      strRueck = str_p  ' es soll str_p zurückgegeben werden, deshalb ist strrueck(str_p) unverändert übergeben

      If InStr(1, str_p, varStrReplaceTo_p, CompareMethod_p) = 0 Then Return strRueck

      intNLeft = Len(varStrReplaceTo_p)
      intNRepBy = Len(varStrReplaceBy)

      ' Identical texts are skipped because each new search from position 1 would find the
      ' inserted text again. Under Option Compare Text this test ignores case, so "a" → "A" also
      ' returns the input unchanged.
      If Not varStrReplaceBy = varStrReplaceTo_p Then
        strFind_p = str_p
        intIFind = InStr(1, str_p, varStrReplaceTo_p, CompareMethod_p)
        ' A replacement that contains the searched text would be found again forever, so the
        ' search then goes on after the inserted text.
        Dim bolReplaceByContainsFind As Boolean = InStr(1, varStrReplaceBy, varStrReplaceTo_p, CompareMethod_p) > 0
        Do While intIFind > 0
          strRueck = Left(strRueck, Math.Max(intIFind - 1, 0)) & varStrReplaceBy & Mid(strRueck, intIFind + intNLeft)
          If bolOnlyFirst_p Then Return strRueck
          If bolReplaceByContainsFind Then
            intIFind = InStr(intIFind + intNRepBy, strRueck, varStrReplaceTo_p, CompareMethod_p)
          Else
            intIFind = InStr(1, strRueck, varStrReplaceTo_p, CompareMethod_p)
          End If
        Loop
      End If

      Return strRueck
    End Function
    ''' <summary>
    ''' Asc codes outside printable 32–126, such as tabs, line breaks and umlauts, become
    ''' ReplaceChar_p. Nothing or "" gives "".
    ''' </summary>
    Public Function StringRemoveSpecialChars(ByVal String_p As String, Optional ByVal ReplaceChar_p As Char = "_"c) As String
      Dim stringBuilder As New StringBuilder
      If String.IsNullOrEmpty(String_p) Then Return ""
      For Each c As Char In String_p
        Dim charAsInt As Integer = Asc(c)
        If charAsInt >= 32 And charAsInt <= 126 Then
          stringBuilder.Append(c)
        Else
          stringBuilder.Append(ReplaceChar_p)
        End If
      Next
      Return stringBuilder.ToString
    End Function
#End Region

#Region "Text"
    ' entfernt in jeder Zeile eines Textes die Leerzeichen am Zeilenende
    Public Function TextTrimEnd(ByRef Text_p As String) As String

      ' sammelt alle Zeilen ohne Leerzeichen am Ende
      Dim stringBuilder As New StringBuilder
      ' nimmt die Zeilen des Textes
      Dim strTextPart() As String = Text_p.Split(New String() {vbCrLf}, StringSplitOptions.None)

      For lngI As Integer = 0 To strTextPart.Length - 1
        ' The last line gets no line break, so a text without a final CrLf does not gain one. Only
        ' CrLf splits lines; a lone LF stays inside a line.
        If lngI = strTextPart.Length - 1 Then ' Letzte Zeile aus dem Text
          stringBuilder.Append(strTextPart(lngI).TrimEnd())
        Else                                  ' Alle anderen aus der Liste
          stringBuilder.AppendLine(strTextPart(lngI).TrimEnd())
        End If
      Next

      TextTrimEnd = stringBuilder.ToString
    End Function

    ' gibt die Werte an Stelle "PosN_p" zurück
    Public Function StringStrSep_GetPosI(ByVal str_p As String, ByVal PosN_p As Integer, Optional ByVal strSep_p As String = JFLIBgstrSep) As String

      Dim lngLSep As Integer
      Dim lngI As Integer
      Dim lngIStr As Integer
      Dim str_pWork As String

      lngLSep = Len(strSep_p)

      str_pWork = str_p
      lngI = InStr(str_pWork, strSep_p, CompareMethod.Text)
      lngIStr = 1
      ' Positions are 1-based. For "a;b;c", position 2 cuts the text to "b;c" and then takes "b".
      Do While lngI > 0 And lngIStr < PosN_p
        lngI = InStr(str_pWork, strSep_p, CompareMethod.Text)
        str_pWork = Mid(str_pWork, lngI + lngLSep)
        lngIStr = lngIStr + 1
      Loop

      ' An element is returned only when a separator follows it: in "a;b;c" position 3 gives "",
      ' in "a;b;c;" it gives "c".
      StringStrSep_GetPosI = Left(str_pWork, Math.Max(InStr(str_pWork, strSep_p, CompareMethod.Text) - 1, 0))

    End Function

    ' gibt true zurück wenn das Element in der Liste von Elementen ist; Elemente nach "!NOT!" schließen aus
    Public Function StringIsLikeOneElementInString(ByVal String_p As String, ByVal StringInSplittByChar_p() As Char, ByVal CompareElemWithStr_p As String, ByVal ExcludeViaNot_Is_ExcludeDominant_p As Boolean) As JF_Return_cls
      ' The left part is cut at the last "!NOT!" and the right part after the first one. Example
      ' "A*;B*!NOT!BX*" split by ';' against "BXY": left matches "B*" and right matches "BX*".
      ' When exclusion is dominant the result is False; otherwise only the left part decides and
      ' the result is True.
      If String_p.Contains("!NOT!") Then
        Dim strElementL As String = StringTrimOnWordR(String_p, "!NOT!")
        Dim strElementR As String = StringTrimOnWordL(String_p, "!NOT!")
        Dim bolElementL As Boolean = StringIsLikeOneElementInString(strElementL, StringInSplittByChar_p, CompareElemWithStr_p).ReturnBol
        Dim bolElementR As Boolean = StringIsLikeOneElementInString(strElementR, StringInSplittByChar_p, CompareElemWithStr_p).ReturnBol
        If ExcludeViaNot_Is_ExcludeDominant_p Then
          If bolElementR Then Return New JF_Return_cls(False)
          Return New JF_Return_cls(bolElementL)
        Else
          If bolElementL Then Return New JF_Return_cls(True)
          Return New JF_Return_cls(False)
        End If
      Else
        Return StringIsLikeOneElementInString(String_p, StringInSplittByChar_p, CompareElemWithStr_p)
      End If
    End Function
    ' gibt true zurück wenn das Element in der Liste von Elementen ist (CompareMethod.Text)
    Public Function StringIsLikeOneElementInString(ByVal String_p As String, ByVal StringInSplittByChar_p As Char(), ByVal CompareElemWithStr_p As String) As JF_Return_cls
      Return StringIsLikeOneElementInStringArray(String_p.Split(StringInSplittByChar_p), CompareElemWithStr_p)
    End Function
    ''' <summary>
    ''' Stops at the first element whose result reports ResultIsEverythingOk. When nothing matches,
    ''' the result of the last element is returned. A Nothing or empty array gives a new False
    ''' result.
    ''' </summary>
    Public Function StringIsLikeOneElementInStringArray(ByVal StringArray_p As String(), ByVal StrCompare_p As String) As JF_Return_cls
      Dim JF_Return_cls_result As JF_Return_cls = Nothing
      If Not StringArray_p Is Nothing Then
        For Each str_act As String In StringArray_p
          JF_Return_cls_result = StringIsLikeString(str_act, StrCompare_p)
          If JF_Return_cls_result.ResultIsEverythingOk Then Exit For
        Next
      End If
      If JF_Return_cls_result Is Nothing Then JF_Return_cls_result = New JF_Return_cls(False)
      Return JF_Return_cls_result
    End Function
    ''' <summary>
    ''' Tries plain equality first, then each side as the Like pattern of the other, so "A*" matches
    ''' "ABC" whichever argument holds the pattern. ReturnString is always StrCompareBase_p.
    ''' </summary>
    Public Function StringIsLikeString(ByVal StrCompareBase_p As String, ByVal StrCompareWith_p As String) As JF_Return_cls
      Dim JF_Return_cls_rueck As JF_Return_cls = New JF_Return_cls(False)
      ' Equality is checked before Like so that text containing pattern characters, such as "[A]",
      ' still matches itself.
      If StrCompareBase_p.ToUpper = StrCompareWith_p.ToUpper Then JF_Return_cls_rueck.ReturnBol = True : JF_Return_cls_rueck.ResetResultValuesToOk() : JF_Return_cls_rueck.ReturnString = StrCompareBase_p : Return JF_Return_cls_rueck
      Try
        ' A pattern that Like rejects throws; the empty Catch turns that into "no match" and goes
        ' on to the next test.
        If StrCompareWith_p.ToUpper Like StrCompareBase_p.ToUpper Then JF_Return_cls_rueck.ReturnBol = True : JF_Return_cls_rueck.ResetResultValuesToOk() : JF_Return_cls_rueck.ReturnString = StrCompareBase_p : Return JF_Return_cls_rueck
      Catch ex As Exception
      End Try
      Try
        If StrCompareBase_p.ToUpper Like StrCompareWith_p.ToUpper Then JF_Return_cls_rueck.ReturnBol = True : JF_Return_cls_rueck.ResetResultValuesToOk() : JF_Return_cls_rueck.ReturnString = StrCompareBase_p : Return JF_Return_cls_rueck
      Catch ex As Exception
      End Try
      Return JF_Return_cls_rueck
    End Function

    ''' <summary>
    ''' Padding with "§" keeps a shorter str_p from equal-looking partial matches. Under Option
    ''' Compare Text the test ignores case: "Select x" with "SELECT " gives "x".
    ''' </summary>
    Public Function StringTrimLIfWordIstOnFirstPos(ByVal str_p As String, ByVal StringToCutLeft_p As String) As String
      'Trimmt den linken String ab, wenn das Word das erste behetstehende ist.
      If StringToCutLeft_p = Left(str_p & StrDup(Len(StringToCutLeft_p), "§"), Len(StringToCutLeft_p)) Then
        StringTrimLIfWordIstOnFirstPos = Right(str_p, Len(str_p) - Len(StringToCutLeft_p))
      Else
        StringTrimLIfWordIstOnFirstPos = str_p
      End If
    End Function

    ''' <summary>
    ''' Cutting more characters than exist gives "" instead of an error.
    ''' </summary>
    Public Function StringTrimRNChars(ByVal Value_p As String, ByVal CutRightCharsN_p As Integer) As String
      'Returns : Value_p ohne die letzten CutRightCharsN_p Zeichen von rechts.
      Return Left(Value_p, Math.Max(Len(Value_p) - CutRightCharsN_p, 0))
    End Function
    Public Function StringTrimLNChars(ByVal Value_p As String, ByVal CutLeftCharsN_p As Integer) As String
      'Returns : Value_p ohne die ersten CutLeftCharsN_p Zeichen von links.
      Return Right(Value_p, Math.Max(Len(Value_p) - CutLeftCharsN_p, 0))
    End Function
    Public Function StringFilterNumBeginnL(ByVal str_p As String, Optional onEmptyResultUseString_p As String = "") As String
      'Filtert die erste Zahl aus einem String 
      'return: Num oder onEmptyResultUseString_p, wenn im String keine Num.
      Dim str As String = ""

      ' The lazy prefix finds the leftmost number. "Art. 12,5 kg" gives "12,5", "-3.5x" gives
      ' "-3.5", and "1.2.3" gives "1.2".
      Dim regexFind As String = ".*?(-?[0-9]+[\.,]?[0-9]*).*"
      Dim match As Match = Regex.Match(str_p, regexFind)
      If match.Success Then   ' Check if there are at least one(1) match
        str = match.Groups(1).Value
      Else
        str = onEmptyResultUseString_p
      End If
      Return str
    End Function
    Public Function StringTrimEndBlankCrLf(ByVal str_p As String) As String
      'löscht crlf, blank.. usw.
      Return str_p.TrimEnd(New Char() {Chr(32), Chr(13), Chr(10)})
    End Function
    Public Function StringWildCard_GetEasyStr(ByVal strIn As String, Optional ByVal strIfstrInBlank As String = "*", Optional ByVal AutoWildcardBegin As String = "*", Optional ByVal AutoWildcardEnd As String = "*") As String
      'Short:This function is an easy function to add to the users input *-wildcards for the users comfort
      'Description: simply add it like:
      '   SQL/SL/.. & " ="   & Wildcard_GetEasyStr(Usersinput)
      'strIfstrInBlank: sett this string, if strIn is empty.
      'when '*' or '?' in strIn then
      ' > just return strIn
      'when ? not in string then
      ' add leading* and trailing* and return it
      Dim strRueck As String

      If strIn <> "" Then
        ' Input that already contains "*" or "?" is passed through unchanged: "Mei" gives "*Mei*",
        ' "M?ier" stays as typed, and "" gives strIfstrInBlank.
        If StringIsStringInString(strIn, "*") Or StringIsStringInString(strIn, "?") Then
          strRueck = strIn
        Else
          strRueck = AutoWildcardBegin & strIn & AutoWildcardEnd
        End If
      Else
        strRueck = strIfstrInBlank
      End If

      Return strRueck
    End Function
    Public Function StringWildCard_GetEasyStr_Tsql(ByVal str_p As String, Optional ByVal strIfstrInBlank As String = "%", Optional ByVal AutoWildcardBegin As String = "%", Optional ByVal AutoWildcardEnd As String = "%") As String
      'Short:This function is an easy function to add to the users input %-wildcards for the users comfort
      'Description: simply add it like:
      '   SQL/SL/.. & " ="   & Wildcard_GetEasyStr(Usersinput)
      'strIfstrInBlank: sett this string, if str_p is empty.
      'when '%' or '?' in str_p then
      ' > just return str_p
      'when ? not in string then
      ' add leading% and trailing% and return it
      Dim strRueck As String

      If str_p <> "" Then
        If StringIsStringInString(str_p, "%") Or StringIsStringInString(str_p, "?") Then
          strRueck = str_p
        Else
          strRueck = AutoWildcardBegin & str_p & AutoWildcardEnd
          ' A trailing "*" typed by the user merges into the added "%": "Mei*" gives "%Mei*%" and
          ' then "%Mei%".
          strRueck = strRueck.Replace("*%", "%").Replace("%%", "%")
        End If
      Else
        strRueck = strIfstrInBlank
      End If
      Return strRueck
    End Function

    'diese Funktion gibt copyNTimes_p (Standard 2) mal vbCrLf -> chr(13)+chr(10) zurück
    Public Function StringVbcrlfGetNTimes(Optional ByVal copyNTimes_p As Integer = 2) As String
      Dim strtmp As String
      strtmp = ""

      Dim i As Integer
      ' Zero or a negative count gives "".
      For i = 1 To copyNTimes_p
        strtmp = strtmp & vbCrLf
      Next
      StringVbcrlfGetNTimes = strtmp
    End Function

    ''' <summary>
    ''' Occurrences are counted without overlap and ignoring case: "aaaa" with "aa" gives 2.
    ''' </summary>
    Public Function StringSubStringsInStringCound(ByVal instrTest As String, ByVal instrToCount As String) As Integer
      'Return Anz von instrToCount in instrTest

      Dim istrTest As Integer
      Dim Rueck As Integer
      istrTest = InStr(instrTest, instrToCount, CompareMethod.Text)
      If istrTest > 0 Then Rueck = 1 Else Rueck = 0
      Do While istrTest > 0
        istrTest = InStr(istrTest + Len(instrToCount), instrTest, instrToCount, CompareMethod.Text)
        If istrTest > 0 Then Rueck = Rueck + 1
      Loop
      StringSubStringsInStringCound = Rueck
    End Function

    Public Function StringTestifStringIsLongNumber(ByVal instrTest As String) As Boolean
      'return: true or false, if number
      Return IsNumeric(instrTest)
    End Function

    ''' <summary>
    ''' Each pass removes every copy of the found block, left and right words included: "a[x]b[y]c"
    ''' with "[" and "]" gives "abc". A left word without a right word after it stays.
    ''' </summary>
    Public Function StringRemoveAllWordsBetweenWords(ByVal strIn As String, ByVal strLeft As String, ByVal strRight As String, Optional ByVal bolOnlyFirst As Boolean = False) As String
      'remove words surrounded by strLeft and strRight; when bolOnlyFirst then only first parst
      Dim strtmp As String
      strtmp = strIn

      ' erstes wort:
      Do While Len(StringFindNextWordBetweenWord(strtmp, strLeft, strRight, 1, 0, "")) > 0
        Dim strBefore As String = strtmp
        ' entferne den gefundenen Teil samt strLeft und strRight
        strtmp = StringReplaceAllStringParst(strtmp, strLeft & StringFindNextWordBetweenWord(strtmp, strLeft, strRight, 1, 0, "") & strRight, "", bolOnlyFirst)
        ' Falls nur der erste String entferne soll oder nichts entfernt wurde (kein rechtes Wort) -> exit
        If bolOnlyFirst Or strtmp = strBefore Then Exit Do
      Loop

      StringRemoveAllWordsBetweenWords = strtmp
    End Function
    'easy function to add char(34) to string
    Public Function StringAddChr34(inString As String) As String
      Dim strret As String = Chr(34) & inString & Chr(34)
      Return strret
    End Function
    ''' <summary>
    ''' The result is exactly StrLen_p long when StrLen_p exceeds the length of RightLastString_p.
    ''' ("Report",10,,".txt") gives "Report.txt". ("LongReport",10,,".txt") gives "LongR~.txt":
    ''' 10-1-4=5 characters, then "~", then the extension.
    ''' </summary>
    Public Function StringPadRight(ByVal String_p As String, ByVal StrLen_p As Integer, Optional paddingChar_p As Char = " "c, Optional RightLastString_p As String = "", Optional toLongTrailingChar_p As Char = "~"c) As String
      'PadRight, but at the end comes RightLastString_p (Extension)
      If String_p.Length + RightLastString_p.Length > StrLen_p Then
        Return String_p.Substring(0, Math.Max(StrLen_p - 1 - RightLastString_p.Length, 0)) & toLongTrailingChar_p & RightLastString_p
      Else
        Return String_p.PadRight(Math.Max(StrLen_p - RightLastString_p.Length, 0), paddingChar_p) & RightLastString_p
      End If
    End Function
    'PadLeft; alter name
    Public Function StringPadLeft(ByVal StringIn As String, ByVal LengthAofString As Integer, Optional TrailingChar As String = " ") As String
      Dim strReturn As String
      ' Fills on the right with the first character of TrailingChar and cuts to exactly
      ' LengthAofString: "ab",5,"." gives "ab..." and "abcdef",3 gives "abc".
      strReturn = Left(StringIn & StrDup(LengthAofString, TrailingChar), LengthAofString)
      Return strReturn
    End Function
#End Region

#Region "SQL"
    'entfernt alle End-Semikolon bis kein Semikolon als erstes Zeichen von hinten mehr vorhanden ist
    Public Function StringSqlRemoveSemicolon(ByVal strSQL_p As String) As String
      ' Trailing CR, LF and blanks are stripped first, then at most one semicolon. "SELECT 1;"
      ' plus CrLf gives "SELECT 1 ", which always ends with a blank. Trim also removes leading
      ' blanks.
      Do While Right(strSQL_p, 1) = Chr(10) Or Right(strSQL_p, 1) = Chr(13) Or Right(strSQL_p, 1) = " "
        strSQL_p = Trim(Left(strSQL_p, Len(strSQL_p) - 1))
      Loop
      If Right(strSQL_p, 1) = ";" Then strSQL_p = Trim(Left(strSQL_p, Len(strSQL_p) - 1)) & " "

      Return strSQL_p
    End Function
#End Region

#Region "Double"
    'gibt nur den Teil hinter dem Komma zurück
    Public Function DoubleParseDecimalPart(ByVal doub_p As Double) As Double
      'Returns: Nachkommaanteil
      Return doub_p - Fix(doub_p)
    End Function

    'gibt eine String zurück mit x Stellen vor dem Komma und n Stellen nachm komma
    Public Function RealToStringLB(ByVal Real_p As Double, ByVal nStellenVorKomma_p As Integer, ByVal nStellenNachKomma_p As Integer)
      Dim dblRealOK As Double
      Dim strVorKomma As String
      Dim strNachKomma As String
      Dim strRueck As String

      ' runde realeZahl und nimmt den Teil vor dem komma
      dblRealOK = Math.Round(Real_p, nStellenNachKomma_p)
      strVorKomma = Fix(dblRealOK)
      ' The integer part is left-padded with blanks; a longer integer part is kept whole.
      strVorKomma = Space(Math.Max(nStellenVorKomma_p - Len(strVorKomma), 0)) & strVorKomma

      ' nimmt den Wert nach dem Komma
      strNachKomma = StringFindNextWordBetweenChar(Str(dblRealOK), ".", "")
      ' Str always writes "." as the decimal point, whatever the culture. RealToStringLB(3.5,4,2):
      ' rounded 3.5, "   3", then "5" padded to "50", result "   3.50". A whole number has no ".",
      ' so its decimals become all zeros.
      strNachKomma = strNachKomma & StrDup(Math.Max(nStellenNachKomma_p - Len(strNachKomma), 0), "0")

      ' With zero decimals the point is left out entirely.
      If nStellenNachKomma_p = 0 Then
        strRueck = strVorKomma
      Else
        strRueck = strVorKomma & "." & strNachKomma
      End If
      Return strRueck
    End Function
    ''' <summary>
    ''' Zeros are added only when no "." is present: "12",2 gives "12.00", while "12.5" stays
    ''' unchanged.
    ''' </summary>
    Public Function StringAddNullStellen(ByVal inString As String, ByVal nStellenNachKomma As Integer) As String
      If Not StringIsStringInString(inString, ".") Then
        Return inString & "." & StrDup(nStellenNachKomma, "0")
      Else
        Return inString
      End If
    End Function
    ''' <summary>
    ''' Fills on the right with the first character of fillStrLeft_p: ("ab",6,".",";") gives
    ''' "ab...;". Text already too long is returned as is, never cut.
    ''' </summary>
    Public Function StringFillToLengthR(ByVal str_p As String, ByVal LengthNew_p As Integer, Optional ByVal fillStrLeft_p As String = " ", Optional ByVal fillStrEnd_p As String = "") As String
      Dim intNStrToFill As Integer

      intNStrToFill = LengthNew_p - Len(str_p) - Len(fillStrEnd_p)
      If intNStrToFill >= 0 Then
        Return str_p & StrDup(intNStrToFill, fillStrLeft_p) & fillStrEnd_p
      Else
        Return str_p
      End If
    End Function
    ''' <summary>
    ''' CDbl uses the current culture, so the "," produced here is read as the decimal point only
    ''' where that culture uses a comma.
    ''' </summary>
    Public Function StringToDouble(ByVal str_p As String) As Double
      Return CDbl(StringReplaceAllStringParst(str_p, ".", ",", False))
    End Function

#End Region

  End Module
End Namespace
