Option Compare Text

Imports VALSALOR.Tools

Namespace VALSALOR.Tools
''' <summary>
''' The JF_ToolsSql module contains a number of useful subs and functions
''' to work with Sql 
''' </summary>
Public Module JF_ToolsSql

#Region "Formatting Specific Needs"

    ''' <summary>
    ''' Turns user filter text into T-SQL WHERE fragments, and holds a few quoting, date and
    ''' connection-string helpers. Sql_WildcardConvert_fromWindowsToSql_implementation maps Windows
    ''' wildcards (* and ?) to LIKE wildcards (% and _), escapes literal % and _, and wraps the
    ''' outcome in this results class, whose FormatSqlComparison picks LIKE or = from the
    ''' ContainsWildcards flag. The four-argument Filter_AddFilter_GenericSql splits the values at
    ''' "!NOT!" or "!NO!". It sends each side to Filter_AddFilter_GenericSqlGen, which builds an IN
    ''' list and a chain of OR'd LIKE tests from comma- or semicolon-separated values. It then
    ''' appends the combined condition to the caller's builder with AND.
    ''' </summary>
    Public Class Sql_WildcardConvert_Results

        Private ReadOnly originalString_lp As String
        Private ReadOnly asStringBuilder_lp As System.Text.StringBuilder
        ''' <summary>
        ''' Cache for AsString, filled on the first read and never refreshed, so later edits made
        ''' through AsStringBuilder do not show up in AsString or FormatSqlComparison.
        ''' </summary>
        Private asString_lp As String = Nothing
        Private ReadOnly containsWildcards_lp As Boolean
        Private ReadOnly containsEscapedCharacters_lp As Boolean
        ''' <summary>
        ''' Holds the Char default (code 0) when escaping was disabled; ContainsEscapedCharacters is
        ''' then False, so this value is never written into an ESCAPE clause.
        ''' </summary>
        Private ReadOnly escapeCharacter_lp As Char

        ''' <summary>
        ''' Friend, so results come only from the conversion functions in this module, which pass
        ''' the input string and the converted builder.
        ''' </summary>
        Friend Sub New(originalString_p As String,
                       asStringBuilder_p As System.Text.StringBuilder,
                       containsWildcards_p As Boolean,
                       containsEscapedCharacters_p As Boolean,
                       escapeCharacter_p As Char
         )
            originalString_lp = originalString_p
            asStringBuilder_lp = asStringBuilder_p
            containsWildcards_lp = containsWildcards_p
            containsEscapedCharacters_lp = containsEscapedCharacters_p
            escapeCharacter_lp = escapeCharacter_p
        End Sub

        Public ReadOnly Property OriginalString() As String
            Get
                Return originalString_lp
            End Get
        End Property

        Public ReadOnly Property AsStringBuilder() As System.Text.StringBuilder
            Get
                Return asStringBuilder_lp
            End Get
        End Property

        Public ReadOnly Property AsString() As String
            Get
                ' A missing builder yields an empty string rather than Nothing.
                If asString_lp Is Nothing Then
                    asString_lp = If(asStringBuilder_lp Is Nothing, String.Empty, asStringBuilder_lp.ToString())
                End If
                Return asString_lp
            End Get
        End Property

        ''' <summary>
        ''' Uses AsString as already converted and quote-doubled, so the value is not escaped again
        ''' here. Example: for "ab*" with escape '\' and field X, AsString is "ab%" and the result
        ''' is "X LIKE 'ab%'", or "X NOT LIKE 'ab%'" when useEquals is False. For "abc" the result
        ''' is "X='abc'" or "X&lt;&gt;'abc'".
        ''' </summary>
        Public Function FormatSqlComparison(fieldName As String, Optional useEquals As Boolean = True) As String
            If ContainsWildcards Then
                ' The ESCAPE clause is added only when the conversion inserted or kept escape
                ' sequences, so that T-SQL reads them as literals.
                Return String.Format("{0} {1}LIKE '{2}'{3}", fieldName, If(useEquals, "", "NOT "), AsString, If(ContainsEscapedCharacters, String.Format(" ESCAPE '{0}'", EscapeCharacter), ""))
            End If

            Return String.Format("{0}{1}'{2}'", fieldName, If(useEquals, "=", "<>"), AsString)
        End Function

        Public ReadOnly Property ContainsWildcards() As Boolean
            Get
                Return containsWildcards_lp
            End Get
        End Property

        Public ReadOnly Property ContainsEscapedCharacters() As Boolean
            Get
                Return containsEscapedCharacters_lp
            End Get
        End Property

        Public ReadOnly Property EscapeCharacter() As Char
            Get
                Return escapeCharacter_lp
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Joins the values verbatim after fixed key names; ConnectionTimeout is a string, so it is not
    ''' checked as a number. Persist Security Info is always True.
    ''' </summary>
    Public Function SqlServerDBConnectionStringGetFromTemplate(ByVal DataSource As String, ByVal InitialCatalog As String,
                        ByVal UserId As String, ByVal Password As String, ByVal ConnectionTimeout As String _
                        ) As String
        Return "Data Source=" & DataSource & ";" _
                & "Initial Catalog=" & InitialCatalog & ";" _
                & "User ID=" & UserId & ";" _
                & "Password=" & Password & ";" _
                & "Connection Timeout=" & ConnectionTimeout & ";" _
                & "Persist Security Info=True;"
    End Function

    ''' <summary>
    ''' function double every Single quote in SelectValue
    ''' For wild card use StringWildCard_GetEasyStr_Tsql
    ''' </summary>
    ''' <param name="SelectValue_p">C'est pas bien</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Sql_SelectValueFormat(ByVal SelectValue_p As String) As String
        ' Nothing becomes an empty string, so callers can embed the result directly between
        ' quotes.
        If SelectValue_p Is Nothing Then Return String.Empty
        ' Input that already contains doubled quotes and no lone quote is treated as already
        ' escaped and returned unchanged. Example: "O''Brien" stays as it is, "O'Brien" becomes
        ' "O''Brien", and "a''b'c" still has a lone quote after the pairs are removed, so every
        ' quote is doubled to "a''''b''c".
        If SelectValue_p.Contains("''") AndAlso Not SelectValue_p.Replace("''", "").Contains("'") Then
            Return SelectValue_p
        Else
            Return SelectValue_p.Replace("'", "''")
        End If
    End Function
#End Region

#Region "Sql Wildcard Character Translation"

    ''' <summary>
    '''	Converts a string the contains windows wildcards to a string that contains 
    ''' TSQL wildcards
    ''' * any number of Characters, includind none
    ''' ? one charecter
    ''' </summary>
    ''' <param name="SQL_p"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use the improved Sql_WildcardConvert_fromWindowsToSql_sb_ext() method instead.")>
    Public Function Sql_WildcardConvert_fromWindowsToSql(ByVal SQL_p As String) As String
        If SQL_p Is Nothing Then Return String.Empty

        ' Passing Nothing as the escape character turns off escape handling, and False skips quote
        ' doubling, so only * to % and ? to _ are applied.
        Dim results = Sql_WildcardConvert_fromWindowsToSql_ext(SQL_p, Nothing, False)
        Return results.AsString
    End Function

    ''' <remarks>Important default is '\' as escape character for the Windows wildcards</remarks>
    Public Function Sql_WildcardConvert_fromWindowsToSql_ext(ByVal SQL_p As String, Optional ByVal escapeCharacter_p? As Char = "\"c, Optional ByVal escapeSingleQuotes_p As Boolean = True) As Sql_WildcardConvert_Results
        ' Returns Nothing, not an empty result, for Nothing input; callers must test before
        ' reading ContainsWildcards.
        If SQL_p Is Nothing Then Return Nothing

        ' The new builder is the one the implementation edits in place and stores as the result's
        ' AsStringBuilder.
        Return Sql_WildcardConvert_fromWindowsToSql_implementation(New System.Text.StringBuilder(SQL_p), SQL_p, escapeCharacter_p, escapeSingleQuotes_p)
    End Function

    <Obsolete("Use the improved Sql_WildcardConvert_fromWindowsToSql_sb_ext() method instead.")>
    Public Sub Sql_WildcardConvert_fromWindowsToSql_sb(ByRef SQL_p As System.Text.StringBuilder)
        If SQL_p Is Nothing Then Exit Sub

        ' Goes through ToString inside _sb_ext, so the caller's original builder is not edited;
        ' the ByRef argument is instead rebound to the converted builder.
        Dim results = Sql_WildcardConvert_fromWindowsToSql_sb_ext(SQL_p, Nothing, False)
        SQL_p = results.AsStringBuilder
    End Sub

    ''' <remarks>Important default is '\' as escape character for the Windows wildcards</remarks>
    Public Function Sql_WildcardConvert_fromWindowsToSql_sb_ext(ByVal SQL_p As System.Text.StringBuilder, Optional ByVal escapeCharacter_p? As Char = "\"c, Optional ByVal escapeSingleQuotes_p As Boolean = True) As Sql_WildcardConvert_Results
        If SQL_p Is Nothing Then Return Nothing

        ' Converts to a string first, so the passed builder stays unchanged and a fresh builder is
        ' made by the _ext overload.
        Return Sql_WildcardConvert_fromWindowsToSql_ext(SQL_p.ToString(), escapeCharacter_p, escapeSingleQuotes_p)
    End Function

    Private Function Sql_WildcardConvert_fromWindowsToSql_implementation(ByVal SQL_sb As System.Text.StringBuilder,
        ByVal SQL_String As String,
        ByVal escapeCharacter_p? As Char, ByVal escapeSingleQuotes_p As Boolean
    ) As Sql_WildcardConvert_Results
        ' A Nothing escape character disables every escape step below; only the wildcard mapping
        ' and optional quote doubling remain.
        Dim support_escapeCharacter_lp As Boolean = escapeCharacter_p IsNot Nothing
        Dim escapeCharacter_lp As Char = If(support_escapeCharacter_lp, CType(escapeCharacter_p, Char), Nothing)
        Dim containsEscapedCharacters_lp As Boolean = False
        Dim containsWildcard_lp As Boolean
        ' Only *, ? and [ trigger LIKE handling. A value with only % or _ takes the non-wildcard
        ' path and is later compared with =, where those characters have no special meaning.
        If SQL_String.Contains("*") Or SQL_String.Contains("?") _
                     Or SQL_String.Contains("[") Then
            Dim escapeCharacterFound As Boolean
            If support_escapeCharacter_lp Then
                ' Removes every escaped *, ? and [ on a copy, so the flag below is True only if an
                ' unescaped wildcard remains. Example: "a\*b" leaves "ab" (no wildcard), while
                ' "a\*b*" leaves "ab*" (wildcard).
                Dim sb3 As New System.Text.StringBuilder(SQL_String)
                Dim sqlClean As String = sb3.Replace(escapeCharacter_lp & "*", "").Replace(
                    escapeCharacter_lp & "?", "").Replace(
                    escapeCharacter_lp & "[", "").ToString()
                escapeCharacterFound = (sqlClean.Contains("*") Or sqlClean.Contains("?") Or sqlClean.Contains("["))
            Else
                ' Without an escape character, every *, ? and [ counts as a wildcard.
                escapeCharacterFound = True
            End If

            If escapeCharacterFound Then
                If support_escapeCharacter_lp Then
                    If SQL_String.Contains(escapeCharacter_lp) Then
                        ' Escaped sequences are parked as placeholder tokens so that the escape
                        ' doubling and the * and ? mapping below cannot touch them. The token text
                        ' contains no *, ?, % or _.
                        SQL_sb.Replace(escapeCharacter_lp & "*", "<ASTERIX>") _
                            .Replace(escapeCharacter_lp & "?", "<QUESTIONMARK>") _
                            .Replace(escapeCharacter_lp & "[", "<ESCAPED-SQUAREBRACE>") _
                            .Replace(escapeCharacter_lp & "%", "<ESCAPED-PERCENT>") _
                            .Replace(escapeCharacter_lp & "_", "<ESCAPED-UNDERSCORE>") _
                            .Replace(escapeCharacter_lp & escapeCharacter_lp, "<ESCAPED-ESCAPE>")
                    End If
                    ' The snapshot lets the next steps reveal whether any escaping was actually
                    ' inserted.
                    Dim tmpStr As String = SQL_sb.ToString()
                    SQL_sb.Replace(escapeCharacter_lp, escapeCharacter_lp & escapeCharacter_lp)
                    ' Literal % and _ must be escaped before * and ? are turned into % and _, or
                    ' the new wildcards would be escaped too. Example: "50%*" becomes "50\%*"
                    ' here, then "50\%%" below, with ContainsEscapedCharacters True.
                    SQL_sb.Replace("%", escapeCharacter_lp & "%").Replace("_", escapeCharacter_lp & "_")
                    ' Also True when placeholders were parked, since some of them are restored as
                    ' escape sequences that need an ESCAPE clause.
                    containsEscapedCharacters_lp = (tmpStr <> SQL_sb.ToString() OrElse tmpStr.Contains("<ESCAPED-"))
                End If
                SQL_sb.Replace("*", "%").Replace("?", "_")
                If support_escapeCharacter_lp AndAlso SQL_String.Contains(escapeCharacter_lp) Then
                    ' An escaped * or ? comes back bare, because it is literal in LIKE. Escaped [,
                    ' %, _ and escape characters come back with the escape prefix. Example:
                    ' "a\*b?" ends as "a*b_".
                    SQL_sb.Replace("<ASTERIX>", "*").Replace("<QUESTIONMARK>", "?") _
                        .Replace("<ESCAPED-SQUAREBRACE>", escapeCharacter_lp & "[") _
                        .Replace("<ESCAPED-PERCENT>", escapeCharacter_lp & "%") _
                        .Replace("<ESCAPED-UNDERSCORE>", escapeCharacter_lp & "_") _
                        .Replace("<ESCAPED-ESCAPE>", escapeCharacter_lp & escapeCharacter_lp)
                End If

                containsWildcard_lp = True

            Else
                ' Only escaped wildcards were present, so the escape characters before *, ? and [
                ' are dropped and the value stays a plain literal for an = comparison.
                If support_escapeCharacter_lp Then
                    SQL_sb.Replace(escapeCharacter_lp & "*", "*") _
                    .Replace(escapeCharacter_lp & "?", "?") _
                    .Replace(escapeCharacter_lp & "[", "[")
                End If
                containsWildcard_lp = False
            End If
        Else
            If support_escapeCharacter_lp AndAlso SQL_String.Contains(escapeCharacter_lp) Then
                ' No wildcard characters at all: every escape sequence, including a doubled escape
                ' character, is reduced to its bare character for the = comparison.
                SQL_sb.Replace(escapeCharacter_lp & "*", "*").Replace(escapeCharacter_lp & "?", "?").Replace(escapeCharacter_lp & "%", "%").Replace(escapeCharacter_lp & "_", "_").Replace(escapeCharacter_lp & "[", "[").Replace(escapeCharacter_lp & escapeCharacter_lp, escapeCharacter_lp)
            End If
            containsWildcard_lp = False
        End If
        ' Runs last, after all escape handling, on both branches; the obsolete wrappers pass False
        ' and return unquoted text.
        If escapeSingleQuotes_p Then SQL_sb.Replace("'", "''")

        ' OriginalString is the unconverted input, which Filter_AddFilter_GenericSqlGen compares
        ' against "''".
        Return New Sql_WildcardConvert_Results(SQL_String, SQL_sb, containsWildcard_lp, containsEscapedCharacters_lp, escapeCharacter_lp)
    End Function

    ''' <summary>
    ''' Builds 'yyyy-MM-dd HH:mm:ss' and lets SQL Server parse it with style 120. Milliseconds are
    ''' dropped, and the year is not zero-padded.
    ''' </summary>
    Public Function DateTimeForSqlServer(ByVal DateTime_p As DateTime) As String
        Return "Convert(datetime,'" & DateTime_p.Year.ToString & "-" & DateTime_p.Month.ToString("00") & "-" & DateTime_p.Day.ToString("00") _
                & " " & DateTime_p.Hour.ToString("00") & ":" & DateTime_p.Minute.ToString("00") & ":" & DateTime_p.Second.ToString("00") & "',120)"

    End Function

    ''' <summary>
    ''' check if StringIn contains and wild card
    ''' * or % multiple charactor
    ''' ? or _ one Charactor
    ''' </summary>
    ''' <param name="StringIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function StringContainsWildcard(ByVal StringIn As String) As Boolean
        ' Counts both Windows and SQL wildcards; [ and escape characters are not considered, and
        ' Nothing gives False.
        If StringIn Is Nothing Then Return False
        If StringIn.Contains("*") Or StringIn.Contains("?") _
            Or StringIn.Contains("%") Or StringIn.Contains("_") Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Filter:WhereSelect Statements"
    ''' <summary>
    ''' create a Sql Text in a stringBuilder for use in a where select statement
    '''  the stringBilder can then be added to the where statement with the and or condition
    ''' </summary>
    ''' <param name="ColumeName_p"></param>
    ''' <param name="SQLOperator_p"></param>
    ''' <param name="WhereSelect_Values_p"></param>
    ''' <returns>StringBuilder</returns>
    ''' <remarks>
    ''' Handling of special characters in WhereSelect_Values_p:
    '''      '' - Empty String or null values
    '''
    ''' </remarks>
    Public Function Filter_AddFilter_GenericSqlGen(ByVal ColumeName_p As String, ByVal SQLOperator_p As String, ByVal WhereSelect_Values_p As String) As System.Text.StringBuilder
        Dim SQL_Cond As New System.Text.StringBuilder
        Dim SQL_IN As New System.Text.StringBuilder
        Dim SQL_LIKE As String = ""
        Dim SplitSQL As Char() = {","c, ";"c}
        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty
        ' Any operator beginning with "IN" (case ignored) takes the list and wildcard path; every
        ' other operator becomes a single quoted comparison at the end.
        If SQLOperator_p.ToUpper.StartsWith("IN") Then
            ' Empty pieces from adjacent or trailing separators stay in the array but are skipped
            ' in the loop.
            Dim words As String() = WhereSelect_Values_p.Split(SplitSQL)
            ' A single value with plain "IN" skips list building and goes to the private LIKE
            ' helper; "IN-LIST-EX" forces list building even for one value.
            If WhereSelect_Values_p.Contains(SplitSQL(0)) Or WhereSelect_Values_p.Contains(SplitSQL(1)) _
                    Or SQLOperator_p.ToUpper = "IN-LIST-EX" Then 'vbComma or vbSemicolon
                Dim SQL_LikesTemp As New System.Text.StringBuilder
                For Each Word As String In words

                    ' Each trimmed word is converted with the default '\' escape and quote
                    ' doubling, so wildcard words are ready for FormatSqlComparison.
                    Dim sql_result = Sql_WildcardConvert_fromWindowsToSql_ext(Word.Trim)

                    If sql_result.ContainsWildcards Then
                        If SQL_LikesTemp.Length > 0 Then SQL_LikesTemp.Append(" OR ")
                        SQL_LikesTemp.Append(sql_result.FormatSqlComparison(ColumeName_p))

                    End If

                    ' Non-wildcard, non-empty words feed the IN list; the list quotes the typed
                    ' word itself, not the converted AsString.
                    If sql_result.ContainsWildcards = False And Not String.IsNullOrEmpty(Word.Trim) Then
                        If SQL_IN.Length > 0 Then
                            SQL_IN.Append(",")  'Adding "," between Liste
                        End If
                        ' A word that is exactly two quotes is appended without extra quoting, so
                        ' it acts as the empty-string literal in the IN list.
                        If sql_result.OriginalString = "''" Then
                            SQL_IN.Append(Word)
                        Else
                            SQL_IN.Append("'").Append(Sql_SelectValueFormat(Word.Trim)).Append("'")
                        End If
                    End If
                Next
                SQL_LIKE = SQL_LikesTemp.ToString()
                JF_StringBuilder.TrimEndChar(SQL_IN, SplitSQL)
                ' Example: column X with "a,b*,c" gives SQL_IN "'a','c'" and SQL_LIKE "X LIKE
                ' 'b%'", which produce "(X IN ('a','c') OR X LIKE 'b%')".
                If SQL_IN.Length > 0 And SQL_LIKE <> "" Then
                    SQL_Cond.Append("(").Append(ColumeName_p).Append(" IN (").Append(SQL_IN).Append(")").Append(" OR ").Append(SQL_LIKE).Append(")")
                Else
                    If SQL_IN.Length > 0 Then
                        ' One word can reach here only through "IN-LIST-EX", giving "X = 'a'"
                        ' instead of a one-item IN list.
                        If words.Length = 1 Then
                            SQL_Cond.Append(ColumeName_p).Append(" = ").Append(SQL_IN)
                        Else
                            SQL_Cond.Append(ColumeName_p).Append(" IN (").Append(SQL_IN).Append(")")
                        End If
                    End If
                    ' If every word was empty, SQL_Cond stays empty and callers treat that as no
                    ' filter.
                    If SQL_LIKE <> "" Then SQL_Cond.Append("(").Append(SQL_LIKE).Append(")")
                End If
            Else
                SQL_Cond.Append(Filter_AddFilter_LikeSql(ColumeName_p, WhereSelect_Values_p))
            End If
        Else
            ' Example: column X, operator ">=", value "O'B" gives "X >= 'O''B'".
            SQL_Cond.Append(ColumeName_p).Append(" ").Append(SQLOperator_p).Append(" '").Append(Sql_SelectValueFormat(WhereSelect_Values_p)).Append("'")
        End If
        Return SQL_Cond
    End Function
    ''' <summary>
    ''' Returns a new StringBuilder with SQL_p, SQLcondition_p and SQLtoAdd_p
    ''' consider all the Filter_AddFilter_GenericSql() function formating
    ''' </summary>
    ''' <param name="SQL_p">the existing sql</param>
    ''' <param name="SQLcondition_p">the condition placed between SQL_p and SQLtoAdd_p</param>
    ''' <param name="SQLtoAdd_p">the sql to add</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Filter_AddFilter_GenericSql_remove(ByVal SQL_p As System.Text.StringBuilder, ByVal SQLcondition_p As String, ByVal SQLtoAdd_p As String) As System.Text.StringBuilder
        ' Builds a new builder and leaves SQL_p unchanged; when nothing is added, the result is
        ' just a copy of SQL_p.
        If SQLtoAdd_p Is Nothing Then SQLtoAdd_p = String.Empty
        Dim Sqlnew As New Text.StringBuilder
        If SQLtoAdd_p = "" Then Return Sqlnew.Append(SQL_p)
        If SQL_p.Length > 0 Then
            ' The joining condition is written only after existing text, so a first fragment gets
            ' no leading AND or OR.
            Sqlnew.Append(SQL_p).Append(" ").Append(SQLcondition_p).Append(" ")
        End If
        Sqlnew.Append(SQLtoAdd_p)
        Return Sqlnew
    End Function
    ''' <summary>
    ''' Add SQLtoAdd_p to SQL_p
    ''' </summary>
    ''' <param name="SQL_p">the sql string SQLcondition_p and SQLtoAdd_p are appended to</param>
    ''' <param name="SQLcondition_p">the condition placed between SQL_p and SQLtoAdd_p</param>
    ''' <param name="SQLtoAdd_p"></param>
    ''' <remarks>The param SQL_p is not reset</remarks>
    Public Sub Filter_AddFilter_GenericSql(ByRef SQL_p As System.Text.StringBuilder, ByVal SQLcondition_p As String, ByVal SQLtoAdd_p As String)
        ' Edits SQL_p in place; an empty or Nothing addition leaves it untouched.
        If SQLtoAdd_p Is Nothing Then SQLtoAdd_p = String.Empty
        If SQLtoAdd_p.Length < 1 Then Exit Sub
        If SQL_p.Length > 0 Then
            SQL_p.Append(" ").Append(SQLcondition_p).Append(" ")
        End If
        SQL_p.Append(SQLtoAdd_p)
    End Sub
    ''' <summary>
    ''' Take a string and return the left (before the "!NOT!") and right sides.
    ''' </summary>
    ''' <param name="stringToSplit">The string to split</param>
    ''' <returns>An array of strings.
    ''' If doesn't contains "!NOT!" or "!NO!" (any case) then one string is returned.
    ''' If contains "!NOT!" or "!NO!" then two strings are returned.</returns>
    ''' <remarks></remarks>
    Public Function StringSplitAtNotSeparator(ByVal stringToSplit As String) As String()
        Dim iPos As Integer
        Dim iLens As Integer

        ' "!NOT!" is searched before "!NO!", so it wins when both occur. Only the first marker
        ' splits, and any later marker stays in the right part. Example: "a,b!not!c" gives {"a,b",
        ' "c"}.
        iPos = stringToSplit.IndexOf("!NOT!", StringComparison.InvariantCultureIgnoreCase)
        If iPos >= 0 Then
            iLens = 5
        End If
        If iPos < 0 Then
            iPos = stringToSplit.IndexOf("!NO!", StringComparison.InvariantCultureIgnoreCase)
            If iPos >= 0 Then
                iLens = 4
            End If
        End If
        If iPos >= 0 Then
            Return New String() {stringToSplit.Substring(0, iPos), stringToSplit.Substring(iPos + iLens)}
        End If
        Return New String() {stringToSplit}
    End Function

    ''' <summary>
    ''' retun a where select statement. 
    ''' </summary>
    ''' <param name="SQL_pr"></param>
    ''' <param name="ColumeName_p">the table column as string</param>
    ''' <param name="SQLcondition_p">the operator passed to Filter_AddFilter_GenericSqlGen</param>
    ''' <param name="WhereSelect_Values_p">values separated by "," or ";", with the wildcards * and ?;
    ''' values after "!NOT!" or "!NO!" are excluded</param>
    Public Sub Filter_AddFilter_GenericSql(ByVal SQL_pr As System.Text.StringBuilder,
            ByVal ColumeName_p As String, ByVal SQLcondition_p As String,
            ByVal WhereSelect_Values_p As String, Optional ByVal vbCrLfAdd As Boolean = False)
        Dim SQL_Onefilter As New System.Text.StringBuilder
        Dim SQL_Incl As New System.Text.StringBuilder, SQLexcl As New System.Text.StringBuilder
        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty
        ' Line breaks become ';' separators and tabs are removed, so pasted multi-line lists split
        ' like semicolon lists.
        WhereSelect_Values_p = WhereSelect_Values_p.Replace(vbCrLf, ";").Replace(vbTab, "")
        Dim words As String() = StringSplitAtNotSeparator(WhereSelect_Values_p)

        Dim sIncl, sExcl As String
        If words.Length = 2 Then
            sIncl = words(0)
            sExcl = words(1)
        Else
            sExcl = ""
            ' With no marker the whole value is the inclusion side; an input such as "!NOT!x" has
            ' an empty inclusion side and gives only an exclusion.
            sIncl = WhereSelect_Values_p
        End If
        If sIncl <> "" Then
            SQL_Incl = Filter_AddFilter_GenericSqlGen(ColumeName_p, SQLcondition_p, sIncl)
        End If
        If sExcl <> "" Then
            SQLexcl = Filter_AddFilter_GenericSqlGen(ColumeName_p, SQLcondition_p, sExcl)
        End If
        ' Example: column C, operator "IN", values "a;b!NOT!b2,b3" give "((C IN ('a','b')) AND NOT
        ' (C IN ('b2','b3')))".
        If SQL_Incl.Length > 0 And SQLexcl.Length > 0 Then
            SQL_Onefilter.Append("((").Append(SQL_Incl).Append(") AND NOT (").Append(SQLexcl).Append("))")
        Else
            If SQL_Incl.Length > 0 Then
                SQL_Onefilter.Length = 0
                SQL_Onefilter.Append(SQL_Incl)
            End If
            If SQLexcl.Length > 0 Then
                SQL_Onefilter.Length = 0
                ' An exclusion alone becomes "(NOT ...)", so it still filters when no inclusion
                ' values were given.
                SQL_Onefilter.Append("(NOT ").Append(SQLexcl).Append(")")
            End If
        End If
        ' Nothing is appended, not even the AND or the line break, when both sides produced no
        ' SQL.
        If SQL_Onefilter.Length > 0 Then
            ' Filters are always joined with AND; the first filter in an empty builder gets no
            ' prefix.
            If SQL_pr.Length > 0 Then
                SQL_pr.Append(" AND ")
            End If
            SQL_pr.Append(SQL_Onefilter)
            If vbCrLfAdd Then SQL_pr.Append(vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Append a LIKE condition for ColumeName_p to SqlCur_p, joined with SQLOperator_p.
    ''' </summary>    
    Public Function Filter_AddFilter_LikeSql(ByVal SqlCur_p As String, ByVal SQLOperator_p As String, ByVal ColumeName_p As String,
            ByVal WhereSelect_Values_p As String) As String
        Dim SQL_returnLike As String = ""

        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty
        If WhereSelect_Values_p <> "" Then
            If SqlCur_p <> "" Then SQL_returnLike = SqlCur_p & " " & SQLOperator_p & "  "

            ' The pattern comes from JF_ToolsString.StringWildCard_GetEasyStr_Tsql and then has
            ' its quotes doubled; no ESCAPE clause is added.
            SQL_returnLike &= ColumeName_p & " LIKE '" & Sql_SelectValueFormat(JF_ToolsString.StringWildCard_GetEasyStr_Tsql(WhereSelect_Values_p, "", "", "%")) & "'"
        Else
            SQL_returnLike = SqlCur_p
        End If
        Return SQL_returnLike
    End Function

    ''' <summary>
    ''' Handles the single-value case for Filter_AddFilter_GenericSqlGen. It returns an empty string
    ''' for an empty value, so no condition is added.
    ''' </summary>
    Private Function Filter_AddFilter_LikeSql(ByVal ColumeName_p As String, ByVal WhereSelect_Values_p As String) As String
        Dim SQL_Return As String = ""

        If WhereSelect_Values_p Is Nothing Then WhereSelect_Values_p = String.Empty
        ' Two quotes stand for "empty or missing". Example: column C gives "(C='' or C IS Null)".
        If WhereSelect_Values_p = "''" Then
            SQL_Return &= String.Format("({0}='' or {0} IS Null)", ColumeName_p)
        ElseIf WhereSelect_Values_p <> "" Then
            SQL_Return &= ColumeName_p & " LIKE '" & Sql_SelectValueFormat(JF_ToolsString.StringWildCard_GetEasyStr_Tsql(WhereSelect_Values_p, "", "", "%")) & "'"
        End If
        Return SQL_Return
    End Function

#End Region
End Module

End Namespace
