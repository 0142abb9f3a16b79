Imports System.Text
Imports VALSALOR.Tools.JF_Ora

''' <summary>
''' Each test that touches disk gets its own directory from TempDir, so tests never see each other's
''' files.
''' </summary>
Public Class UtilityTests

    ''' <summary>
    ''' A GUID in format N gives 32 hex digits without hyphens, so every call yields a new, empty
    ''' directory under the system temp path.
    ''' </summary>
    Private Shared Function TempDir() As String
        Dim d = Path.Combine(Path.GetTempPath(), "ut_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' A public class with settable properties and an implicit parameterless constructor, used as
    ''' the payload for the XML round trip.
    ''' </summary>
    Public Class Item
        Public Property Name As String
        Public Property Count As Integer
    End Class

    <Fact>
    Public Sub J28_ObjectsRoundTripThroughXmlFiles()
        Dim dir = TempDir()
        Dim file1 = Path.Combine(dir, "item.xml")
        Dim ser As New JF_ObjectSerialization_cls
        ser.WriteToXML_DPNE(New Item With {.Name = "a b", .Count = 3}, file1)
        Dim back = ser.ReadFromXML_DPNE(Of Item)(file1)
        Assert.Equal("a b", back.Name)
        Assert.Equal(3, back.Count)
        Assert.Contains("<Name>a b</Name>", ser.toStringConvert(back))
        ' The non-ASCII letter must appear literally inside the element, not as a character
        ' reference.
        Assert.Contains("<Name>Müller</Name>", ser.toStringConvert(New Item With {.Name = "Müller"}))

        ' A control character reference is injected into the saved file; the reader still loads it
        ' and hands back a blank in its place.
        IO.File.WriteAllText(file1, IO.File.ReadAllText(file1).Replace("a b", "a&#x1;b"))
        Assert.Equal("a b", ser.ReadFromXML_DPNE(Of Item)(file1).Name)
        ' Vertical tab turns into a blank while the tab reference survives as a real tab, giving
        ' 'a b' + tab + 'c'.
        IO.File.WriteAllText(file1, IO.File.ReadAllText(file1).Replace("a&#x1;b", "a&#xB;b&#x9;c"))
        Assert.Equal("a b" & vbTab & "c", ser.ReadFromXML_DPNE(Of Item)(file1).Name)

        Dim missing As Item = New Item
        ' On a missing file the ByRef target is set to Nothing, even though it held an object. The
        ' returned result carries the file-not-found enum and the text 'fnf:' followed by the full
        ' path.
        Dim result = ser.ReadFromXML_DPNE(Of Item)(Path.Combine(dir, "none.xml"), missing)
        Assert.Null(missing)
        Assert.Equal(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound, result.ErrMsg_enum)
        Assert.Equal("fnf:" & Path.Combine(dir, "none.xml"), result.ErrMsg)
    End Sub

    <Fact>
    Public Sub J30_StopwatchesReportTheirShares()
        Dim watches As New JF_Stopwatchs_cls("Run")
        Dim load = watches.AddNewStopWatch("load")
        Dim save = watches.AddNewStopWatch("save")
        load.Start()
        Threading.Thread.Sleep(30)
        ' Starting the second watch must stop the first, so only one watch in the set runs at a
        ' time and the shares do not overlap.
        save.Start()
        Assert.False(load.StopWatchProp.IsRunning)
        Threading.Thread.Sleep(30)
        save.Stop()
        Dim report = watches.ResultsPrint()
        Assert.Contains("load", report)
        Assert.Contains("save", report)
        Assert.Contains("Total Time (TT)", report)
        Dim total = load.TimeTicks + save.TimeTicks
        ' The shares of all watches sum to 1; six decimal places absorb floating rounding.
        Assert.Equal(1.0, load.TimeTicks / total + save.TimeTicks / total, 6)
        ' Each share is printed as a percent with two decimals, right-aligned in a field of seven
        ' characters inside brackets; the digits follow the current culture.
        Assert.Contains(String.Format("[{0,7:P2}]", load.TimeTicks / total), report)
    End Sub

    <Fact>
    Public Sub J31_StringHelpers()
        ' The LR variant pairs nested brackets: in 'a(b(c)d)e' the first '(' matches the last ')',
        ' giving 'b(c)d'. The input 'abc' has no opening bracket and yields an empty string.
        Assert.Equal("b(c)d", JF_ToolsString.StringFindNextWordBetweenCharLR("a(b(c)d)e", "(", ")"))
        Assert.Equal("", JF_ToolsString.StringFindNextWordBetweenCharLR("abc", "(", ")"))
        Assert.Equal("b", JF_ToolsString.StringFindNextWordBetweenChar("a'b'c", "'", "'"))
        Assert.Equal("a", JF_ToolsString.StringFindNextWordBetweenWord("x[a]y", "[", "]"))
        ' Without the delimiters the supplied default comes back instead of an empty string.
        Assert.Equal("dflt", JF_ToolsString.StringFindNextWordBetweenWord("xy", "[", "]", 1, 0, "dflt"))
        ' The value after the key is taken up to the next blank unless quoted; quotes are stripped
        ' by default and kept when the last argument is True.
        Assert.Equal("x y.txt", JF_ToolsString.StringParamParseValue("-p1 ""x y.txt"" -p2 z", "-p1", "none"))
        Assert.Equal("""x y.txt""", JF_ToolsString.StringParamParseValue("-p1 ""x y.txt""", "-p1", "none", True))
        ' A key ending in '=' takes the text right after it, up to the blank.
        Assert.Equal("z", JF_ToolsString.StringParamParseValue("-p2=z -p3", "-p2=", "none"))
        Assert.Equal("none", JF_ToolsString.StringParamParseValue("-p2 z", "-p9", "none"))
        Assert.Equal("z", JF_ToolsString.StringParamParseValue("-p1 ""x y.txt"" -p2 z", "-p2", "none"))
        Assert.Equal(3, JF_ToolsString.DoubleGetNachKommaStellen(3.125))
        Assert.Equal(0, JF_ToolsString.DoubleGetNachKommaStellen(7.0))
        Assert.True(JF_ToolsString.StringTestifStringIsLongNumber("12"))
        Assert.False(JF_ToolsString.StringTestifStringIsLongNumber("12a"))
        Assert.Equal("b;c", JF_ToolsString.StringTrimOnWordL("a;b;c", ";"))
        Assert.Equal("a;b", JF_ToolsString.StringTrimOnWordR("a;b;c", ";"))
        Assert.Equal("dflt", JF_ToolsString.StringTrimOnWordR("abc", ";", "dflt"))
        Assert.Equal("a_b", JF_ToolsString.StringReplaceMultipleCharsWithOneChar("a  b", " "c, "_"c))
        Assert.Equal("a b", JF_ToolsString.StringRemoveMultipleChars("a    b", " "c))
        Assert.Equal("x-y-z", JF_ToolsString.StringReplaceMultiple("x,y;z", {",", ";"}, "-"))
        ' Positions count from 1, so position 2 of 'a;b;c;' is 'b'.
        Assert.Equal("b", JF_ToolsString.StringStrSep_GetPosI("a;b;c;", 2, ";"))
        ' Patterns are comma separated, and '!NOT!' starts exclusions. 'ABC' matches A* and is not
        ' excluded. 'AXE' matches A* but also AX*, so it is rejected.
        Assert.True(JF_ToolsString.StringIsLikeOneElementInString("A*,B*!NOT!AX*", {","c}, "ABC", True).ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeOneElementInString("A*,B*!NOT!AX*", {","c}, "AXE", True).ReturnBol)
        Assert.False(JF_ToolsString.StringIsLikeOneElementInString("A*,B*", {","c}, "CD").ReturnBol)
        ' The number keeps its sign and its decimal comma, and the scan stops at the next
        ' non-numeric text. Input without digits returns the default.
        Assert.Equal("-12,5", JF_ToolsString.StringFilterNumBeginnL("Temp: -12,5 C"))
        Assert.Equal("none", JF_ToolsString.StringFilterNumBeginnL("abc", "none"))
        ' Plain text is wrapped in wildcards so it matches anywhere, while text that already holds
        ' '?' is left as it is; the T-SQL variant wraps with '%'.
        Assert.Equal("*abc*", JF_ToolsString.StringWildCard_GetEasyStr("abc"))
        Assert.Equal("a?c", JF_ToolsString.StringWildCard_GetEasyStr("a?c"))
        Assert.Equal("%abc%", JF_ToolsString.StringWildCard_GetEasyStr_Tsql("abc"))
        ' The extension counts toward the width of 10. 'Report' plus '.txt' is exactly 10 and
        ' stays whole. 'LongReport' plus '.txt' would be 14, so the name is cut to 5 characters
        ' and '~' marks the cut: 'LongR~.txt'.
        Assert.Equal("Report.txt", JF_ToolsString.StringPadRight("Report", 10, , ".txt"))
        Assert.Equal("LongR~.txt", JF_ToolsString.StringPadRight("LongReport", 10, , ".txt"))
        ' The fill character is added after the text until the width is reached: 'ab' becomes
        ' 'ab...'.
        Assert.Equal("ab...", JF_ToolsString.StringPadLeft("ab", 5, "."))
        ' With 3 and 2 the result is always 6 characters, blank-padded in front: 3.14159 rounds to
        ' '  3.14', and 12.5 becomes ' 12.50'.
        Assert.Equal("  3.14", JF_ToolsString.RealToStringLB(3.14159, 3, 2))
        Assert.Equal(" 12.50", JF_ToolsString.RealToStringLB(12.5, 3, 2))
        ' Both the semicolon and the trailing line break are gone, leaving exactly one trailing
        ' blank.
        Assert.Equal("select 1 ", JF_ToolsString.StringSqlRemoveSemicolon("select 1;" & vbCrLf))
        ' Matches are counted without overlap, so 'aa' occurs twice in 'aaaa', not three times.
        Assert.Equal(2, JF_ToolsString.StringSubStringsInStringCound("aaaa", "aa"))
        Assert.Equal("abc", JF_ToolsString.StringRemoveAllWordsBetweenWords("a[x]b[y]c", "[", "]"))
        ' An opening bracket without a closing one is left in place together with the text after
        ' it.
        Assert.Equal("ab[y", JF_ToolsString.StringRemoveAllWordsBetweenWords("a[x]b[y", "[", "]"))
        ' Three blanks collapse to one, so the replacement is applied more than once.
        Assert.Equal("a b", JF_ToolsString.StringReplaceAllStringParst("a   b", "  ", " "))
        ' The capital 'A' is replaced too, so matching ignores case. Each original occurrence gets
        ' 'xa' once, and the inserted 'a' is not replaced again.
        Assert.Equal("xabxa", JF_ToolsString.StringReplaceAllStringParst("Aba", "a", "xa"))
    End Sub

    <Fact>
    Public Sub J32_PathAndFileHelpers()
        Dim p = "/data/logs/app.log"
        ' P drops the leading slash that DP keeps; DPMinus1 goes one directory up, and PTop is the
        ' last directory name only.
        Assert.Equal("data/logs", JF_ToolsFile.ParsePath_P(p))
        Assert.Equal(".log", JF_ToolsFile.ParsePath_E(p))
        Assert.Equal("app", JF_ToolsFile.ParsePath_N(p))
        Assert.Equal("app.log", JF_ToolsFile.ParsePath_NE(p))
        Assert.Equal("/data/logs", JF_ToolsFile.ParsePath_DP(p))
        Assert.Equal("/data", JF_ToolsFile.ParsePath_DPMinus1(p))
        Assert.Equal("/data/logs/app", JF_ToolsFile.ParsePath_DPN(p))
        Assert.Equal("logs", JF_ToolsFile.ParsePath_PTop(p))
        Assert.Equal("/data/logs/app_old.log", JF_ToolsFile.ParsePath_NExtendAtEnd(p, "_old"))
        Assert.Equal("/data/logs/app.txt", JF_ToolsFile.ParsePath_E_Replace(p, ".txt"))

        Dim t As Date = #12/31/2011 2:05:09 PM#
        ' The date and time are joined with '_' and separated inside by '-', with a four-digit
        ' year.
        Assert.Equal("2011-12-31_14-05-09", JF_ToolsFile.DateTimeForFileExtend(t, JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHMS))
        ' The compact form is two-digit year, month, day, hour and minute, without seconds.
        Assert.Equal("1112311405", JF_ToolsFile.DateTimeCompact(t))
        ' The stamp goes between name and extension and omits seconds, unlike the Format_YYMMDDHMS
        ' form above.
        Assert.Equal("/data/logs/app_2011-12-31_14-05.log", JF_ToolsFile.ParsePath_NExtendWithDateAndTime(p, t))
        ' The drive colon, the backslash and the blank each become '_'.
        Assert.Equal("C__a_b.txt", JF_ToolsFile.FileNameRemoveForbiddenChars("C:\a b.txt"))
        Assert.Equal("20.06.12 22:30", JF_ToolsFile.DateTimeFormat(#6/20/2012 10:30:00 PM#, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHM))

        Dim dir = TempDir()
        Dim sub1 = Path.Combine(dir, "sub")
        Assert.True(JF_ToolsFile.DirCreate(sub1).ReturnBol)
        Dim f1 = Path.Combine(sub1, "run01.log")
        Assert.True(JF_ToolsFile.StringListWriteToFile(New List(Of String) From {"a", "b"}, f1, False, Encoding.UTF8).ReturnBol)
        Assert.Equal({"a", "b"}, IO.File.ReadAllLines(f1))
        IO.File.WriteAllText(Path.Combine(sub1, "run07.log"), "")
        ' The search descends into subdirectories, since the file lives only in sub.
        Assert.Equal(f1, JF_ToolsFile.FileFindFirstFileInSubDir(dir, "run01.*"))
        Assert.Equal(2, JF_ToolsFile.FileFindAllFilesInSubDir(dir, "*.log", FileIO.SearchOption.SearchAllSubDirectories).Count)
        ' With run01 and run07 present, the next free name is run08, one above the highest number
        ' and not the gap at 02. The directory above holds no direct match and starts at run01, so
        ' only the given directory is scanned.
        Assert.Equal(Path.Combine(sub1, "run08"), JF_ToolsFile.File_DPN_GetNextNumIn_DP(sub1, "run", "*.log"))
        Assert.Equal(Path.Combine(dir, "run01"), JF_ToolsFile.File_DPN_GetNextNumIn_DP(dir, "run", "*.log"))
        ' The search list is joined with the platform path-list separator, and the first directory
        ' holding the file wins.
        Assert.Equal(f1, JF_ToolsFile.FileFindInPath("run01.log", dir & IO.Path.PathSeparator & sub1))

        ' Only the last-write time is passed; the other two stamps are Nothing.
        Assert.True(JF_ToolsFile.JF_Filetouch(f1, Nothing, t, Nothing).ReturnBol)
        Assert.Equal(t, IO.File.GetLastWriteTime(f1))
        ' Sets the attribute on files below dir, reaching into sub; the second call with False
        ' clears it again.
        JF_ToolsFile.DirAllFilesEditAttr(dir, True, FileAttributes.ReadOnly)
        Assert.True(IO.File.GetAttributes(f1).HasFlag(FileAttributes.ReadOnly))
        JF_ToolsFile.DirAllFilesEditAttr(dir, False, FileAttributes.ReadOnly)
        Assert.False(IO.File.GetAttributes(f1).HasFlag(FileAttributes.ReadOnly))

        ' An exclusive handle blocks every open. FileStreamGet keeps failing until its 50 ms
        ' timeout passes, then throws a plain Exception naming the file.
        Using locked = IO.File.Open(f1, FileMode.Open, FileAccess.Read, FileShare.None)
            Dim ex = Assert.Throws(Of Exception)(Function() JF_ToolsFile.FileStreamGet(f1, timeout_p:=TimeSpan.FromMilliseconds(50)))
            Assert.Equal("Timeout while open file '" & f1 & "'.", ex.Message)
        End Using
        Dim holder = IO.File.Open(f1, FileMode.Open, FileAccess.Read, FileShare.None)
        ' The timer releases the lock after 150 ms. The 5 s timeout succeeds only because
        ' FileStreamGet retries instead of giving up on the first failure.
        Dim release As New Threading.Timer(Sub() holder.Dispose(), Nothing, 150, Threading.Timeout.Infinite)
        Using fs = JF_ToolsFile.FileStreamGet(f1, timeout_p:=TimeSpan.FromSeconds(5))
            Assert.True(fs.CanRead)
        End Using

        Assert.True(JF_ToolsFile.FileDelete(f1))
        ' The directory is removed with its contents; the first result shows success, and the
        ' later check proves it is gone.
        Assert.True(JF_ToolsFile.DirDelete(dir, FileIO.RecycleOption.DeletePermanently).ReturnBol)
        Assert.False(Directory.Exists(dir))
    End Sub

    <Fact>
    Public Sub J33_TextFilesViewsAndCsv()
        Dim dir = TempDir()
        Dim f = Path.Combine(dir, "conf.txt")
        ' The five lines are a data line, an empty line, a comment, a data line with a trailing
        ' comment, and a line of blanks.
        IO.File.WriteAllLines(f, {"a;1", "", "; comment", "b;2  ; trailing", "   "})
        Dim fp As New JF_ToolsFile.JF_FileProcessing_cls(f)
        fp.FileReadAllText()
        Assert.True(fp.Result.ResultIsEverythingOk)
        ' nLines counts all lines, including the empty and blank ones.
        Assert.Equal(5, fp.nLines)
        ' A line of only blanks counts as empty, like the truly empty one.
        Assert.Equal({"a;1", "; comment", "b;2  ; trailing"}, fp.ListOfString_LinesWithOutEmpty_TextLines)
        Assert.Equal({"a;1", "b;2  ; trailing"}, fp.ListOfString_LinesWithOutEmptyOrCommentOut_TextLines)
        ' Text from the first ';' on is cut and the rest trimmed: 'a;1' becomes 'a', and 'b;2  ;
        ' trailing' becomes 'b'.
        Assert.Equal({"a", "b"}, fp.ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextLines)
        Dim nl = vbNewLine
        Assert.Equal("a;1" & nl & "; comment" & nl & "b;2  ; trailing", fp.ListOfString_LinesWithOutEmpty_TextString)
        Assert.Equal("a;1" & nl & "b;2  ; trailing", fp.ListOfString_LinesWithOutEmptyOrCommentOut_TextString)
        Assert.Equal("a" & nl & "b", fp.ListOfString_LinesWithOutEmptyOrCommentOutWithOutExtendetCommentOutText_TextString)
        ' CSV rows keep the raw line numbering, so index 3 is the fourth line of the file. Cells
        ' are split on ';' without trimming.
        Assert.Equal({"b", "2  ", " trailing"}, fp.csv_Obj.csvLines(3).csvRowCell)
        ' Cells are joined back with a ';' after each, giving a trailing separator.
        Assert.Equal("a;1;", fp.csv_Obj.csvLines(0).csvRowCellsAsString())

        Dim copy = Path.Combine(dir, "copy.txt")
        fp.FileWriteAllText(copy, False)
        Assert.Equal(IO.File.ReadAllLines(f), IO.File.ReadAllLines(copy))

        Dim missing As New JF_ToolsFile.JF_FileProcessing_cls(Path.Combine(dir, "none.txt"))
        missing.FileReadAllText()
        Assert.False(missing.Result.ResultIsEverythingOk)
        ' A missing file is not thrown; the failure sits in Result, and Ex is an IOException or a
        ' subtype.
        Assert.IsAssignableFrom(Of IOException)(missing.Result.Ex)

        ' Nothing segments are skipped when the parts are joined, and the directory part is
        ' created because of the flag.
        Dim def = JF_FileDef_cls.FromCombinedPath(dir, "x", Nothing, "y", fileNE:="z.dat", createDirectoryIfMissing:=True)
        Assert.Equal(Path.Combine(dir, "x", "y", "z.dat"), def.File_DPNE)
        Assert.True(Directory.Exists(Path.Combine(dir, "x", "y")))
        Assert.Equal("z.dat", def.File_NE)
        Assert.Equal("z", def.File_N)
        Assert.Equal(".dat", def.File_E)
        Assert.Equal(Path.Combine(dir, "x", "y"), def.File_DP)
        Assert.False(def.File_Exists)
        Dim sized As New JF_FileDef_cls(f)
        Assert.Equal(New FileInfo(f).Length, sized.SizeInByte)
        ' Passing only the base directory, with no further parts, raises ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() JF_FileDef_cls.FromCombinedPath(dir))
    End Sub

    <Fact>
    Public Sub J34_SqlText()
        ' '*' becomes '%' and '?' becomes '_'.
        Dim r = JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("Mei*er?")
        Assert.Equal("Mei%er_", r.AsString)
        Assert.True(r.ContainsWildcards)
        Assert.Equal("name LIKE 'Mei%er_'", r.FormatSqlComparison("name"))
        ' A backslash before '*' keeps a literal star, so no wildcard remains.
        Dim literal = JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("a\*b")
        Assert.Equal("a*b", literal.AsString)
        Assert.False(literal.ContainsWildcards)
        Dim escaped = JF_ToolsSql.Sql_WildcardConvert_fromWindowsToSql_ext("50%_x*")
        ' Literal '%' and '_' are escaped with a backslash. Only then does the comparison gain an
        ' ESCAPE clause, which the first pattern lacked.
        Assert.Equal("50\%\_x%", escaped.AsString)
        Assert.Equal("v LIKE '50\%\_x%' ESCAPE '\'", escaped.FormatSqlComparison("v"))

        Dim sql As New StringBuilder
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "col", "IN", "a,b")
        Assert.Equal("col IN ('a','b')", sql.ToString)
        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "col", "IN", "a*")
        Assert.Equal("col LIKE 'a%'", sql.ToString)
        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "col", "IN", "a,b*!NOT!bx")
        ' Plain values go to IN and wildcard values to LIKE, with the two joined by OR. The part
        ' after '!NOT!' is appended as AND NOT.
        Assert.Equal("(((col IN ('a') OR col LIKE 'b%')) AND NOT (col LIKE 'bx%'))", sql.ToString)
        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "col", "IN", "''")
        ' Two quotes mean empty, which also matches NULL.
        Assert.Equal("(col='' or col IS Null)", sql.ToString)
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "n", "=", "O'Neil")
        ' The builder was not cleared, so the new filter is joined with AND, and the quote in
        ' O'Neil is doubled.
        Assert.Equal("(col='' or col IS Null) AND n = 'O''Neil'", sql.ToString)
        sql.Clear()
        JF_ToolsSql.Filter_AddFilter_GenericSql(sql, "col", "IN", "O'Br*,Meier")
        ' The plain values come first in the output, even though the wildcard value was given
        ' first.
        Assert.Equal("(col IN ('Meier') OR col LIKE 'O''Br%')", sql.ToString)
        Assert.Equal("(col IN ('Meier') OR col LIKE 'Mü%')", JF_ToolsSql.Filter_AddFilter_GenericSqlGen("col", "IN", "Meier, Mü*").ToString)
        ' An empty value in a list with other values stays an IN member, without the NULL check
        ' used when it stands alone.
        Assert.Equal("col IN ('Meier', '')", JF_ToolsSql.Filter_AddFilter_GenericSqlGen("col", "IN", "Meier, ''").ToString)
        Assert.Equal("a = 1", JF_ToolsSql.Filter_AddFilter_GenericSql_remove(New StringBuilder("a = 1"), "AND", "").ToString)

        Assert.Equal("Data Source=srv;Initial Catalog=db;User ID=u;Password=p;Connection Timeout=30;Persist Security Info=True;",
                     JF_ToolsSql.SqlServerDBConnectionStringGetFromTemplate("srv", "db", "u", "p", "30"))
        ' Style 120 is SQL Server's yyyy-mm-dd hh:mi:ss form, so the text converts the same way on
        ' any server language.
        Assert.Equal("Convert(datetime,'2026-01-02 03:04:05',120)", JF_ToolsSql.DateTimeForSqlServer(#1/2/2026 3:04:05 AM#))
    End Sub

    <Fact>
    Public Sub J35_TnsNamesAreParsed()
        Dim f = Path.Combine(TempDir(), "tnsnames.ora")
        ' The comment line, the blank line and the indented continuation lines test that each
        ' entry is gathered from the name through all of its descriptor lines.
        IO.File.WriteAllLines(f, {"# comment", "MYDB =", "  (DESCRIPTION =", "    (ADDRESS = (PROTOCOL = TCP)(HOST = db1)(PORT = 1521))", "    (CONNECT_DATA = (SID = orcl))", "  )", "", "OTHER =", "  (DESCRIPTION = (ADDRESS = (HOST = db2)))"})
        Dim tns As New TnsNamesOra_cls(f)
        Assert.Equal({"MYDB", "OTHER"}, tns.TnsItems.Select(Function(i) i.TnsName))
        ' Lookup ignores case: 'mydb' finds MYDB, and the descriptor has all blanks removed.
        Dim item = tns.TnsItem("mydb")
        Assert.True(item.TnsItemParseOK)
        Assert.Equal("(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=db1)(PORT=1521))(CONNECT_DATA=(SID=orcl)))", item.TnsConnection)
        ' An unknown name still returns an item, carrying the requested name with the parse flag
        ' False.
        Dim unknown = tns.TnsItem("nope")
        Assert.False(unknown.TnsItemParseOK)
        Assert.Equal("nope", unknown.TnsName)
        Dim target As New TnsItem_cls
        Assert.True(tns.TnsItemCopy("OTHER", target))
        Assert.Equal("(DESCRIPTION=(ADDRESS=(HOST=db2)))", target.TnsConnection)
        Assert.False(tns.TnsItemCopy("nope", target))

        Dim second = Path.Combine(TempDir(), "tnsnames.ora")
        IO.File.WriteAllLines(second, {"THIRD =", "  (DESCRIPTION = (ADDRESS = (HOST = db3)))"})
        ' Assigning a new file path replaces the entries; none of the old ones remain.
        tns.tnsNames_Ora_DPNE = second
        Assert.Equal({"THIRD"}, tns.TnsItems.Select(Function(i) i.TnsName))
    End Sub

    <Fact>
    Public Sub J37_TimeHelpers()
        Dim t0 As Date = #1/1/2026 10:00:00 AM#
        ' Exactly 500 ms does not count as differing, and 600 ms does, so the gap must exceed the
        ' threshold.
        Assert.False(JF_Time_cls.DateTimeDiffers(t0, t0.AddMilliseconds(500), 500))
        Assert.True(JF_Time_cls.DateTimeDiffers(t0, t0.AddMilliseconds(600), 500))
        ' Nothing on one side differs, while Nothing on both does not.
        Assert.True(JF_Time_cls.DateTimeDiffers(t0, Nothing, 500))
        Assert.False(JF_Time_cls.DateTimeDiffers(Nothing, Nothing, 500))

        Dim percent As Double
        Dim ok As Boolean
        ' 250 of 1000 done after 10 minutes is 25 percent, so the whole run takes 40 minutes and
        ' is expected to end at t0 plus 40 minutes.
        Dim estimate = JF_Time_cls.TimeCalcEstimation_AsString(1000, 250, t0, t0.AddMinutes(10), percent, ok)
        Assert.True(ok)
        Assert.Equal(0.25, percent)
        Assert.Contains(String.Format("etim.End:[~{0:g}]", t0.AddMinutes(40)), estimate)
        Assert.Contains(" 250/of:1000", estimate)
        ' With zero done no rate exists; the flag turns False and the percent is -1.
        Assert.Equal("Estimation-time not calulated", JF_Time_cls.TimeCalcEstimation_AsString(1000, 0, t0, t0.AddMinutes(10), percent, ok))
        Assert.False(ok)
        Assert.Equal(-1.0, percent)

        ' Only hour and minute are compared: different days and seconds still match.
        Assert.True(JF_Time_cls.DateTimeCompareByHourMin(#1/1/2026 11:59:05 PM#, #3/3/2026 11:59:50 PM#))
        Assert.True(JF_Time_cls.DateTimeCompareByHourMin(t0, t0.AddMinutes(3), TimeSpan.FromMinutes(5)))
        ' A time 3 minutes later falls inside the 5 minute window, but 3 minutes earlier does not.
        Assert.False(JF_Time_cls.DateTimeCompareByHourMin(t0, t0.AddMinutes(-3), TimeSpan.FromMinutes(5)))
        Assert.False(JF_Time_cls.DateTimeCompareByDateHourMin(t0, t0.AddDays(1)))
        Assert.True(JF_Time_cls.DateTimeCompareIsInTimeSpan(t0, TimeSpan.FromMinutes(5), t0.AddMinutes(5), t0))

        ' The decimal separator follows the current culture, so the expected text is built from
        ' it.
        Dim sep = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        ' 90 s gives 1.50 minutes as a decimal, not 1:30. Below one millisecond the raw tick count
        ' is printed after a blank.
        Assert.Equal("1" & sep & "50(min)", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromSeconds(90)))
        Assert.Equal("2" & sep & "50(sec)", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromSeconds(2.5)))
        Assert.Equal("5" & sep & "00(msec)", JF_Time_cls.DurationOfTimeSpann_toStr(TimeSpan.FromMilliseconds(5)))
        Assert.Equal(" 42(ticks)", JF_Time_cls.DurationOfTimeSpann_toStr(New TimeSpan(42)))

        Dim local As New Date(2026, 1, 2, 3, 4, 5, DateTimeKind.Local)
        ' Without a format argument the short day.month.year hour:minute form is used.
        Assert.Equal("02.01.26 03:04", JF_Time_cls.DateTimeF(local))
        Assert.Equal("02.01.2026 03:04:05", JF_Time_cls.DateTimeF(local, JF_Time_cls.DateTimeF_enum.dd_MM_yyyy_hh_mm_ss))
        Assert.Equal("03:04", JF_Time_cls.DateTimeF(local, JF_Time_cls.DateTimeF_enum.hh_mm))
        Assert.Equal(90L, JF_Time_cls.TimeDif_Seconds(t0, t0.AddSeconds(-90)))
        ' Parsing through the DDMMYYHM form drops the seconds.
        Assert.Equal(#1/2/2026 3:04:00 AM#, JF_Time_cls.DateTimeParse(#1/2/2026 3:04:05 AM#, JF_ToolsFile.DateTimeFormat2_enum.DDMMYYHM))
    End Sub

    <Fact>
    Public Sub J38_FileHashes()
        Dim f = Path.Combine(TempDir(), "data.bin")
        Dim bytes = Encoding.UTF8.GetBytes("hash me")
        IO.File.WriteAllBytes(f, bytes)
        ' SHA1 is the default algorithm; the bytes must equal a direct hash of the file content.
        Assert.Equal(Security.Cryptography.SHA1.Create().ComputeHash(bytes), JF_HashCodes_Rev2015_01.ComputeHashcode(f))
        Assert.Equal(Security.Cryptography.MD5.Create().ComputeHash(bytes), JF_HashCodes_Rev2015_01.ComputeHashcode(f, JF_HashCodes_Rev2015_01.HashcodeAlgorithm.MD5))
        ' A missing file surfaces as a plain Exception whose message names the file.
        Dim ex = Assert.Throws(Of Exception)(Function() JF_HashCodes_Rev2015_01.ComputeHashcode(f & ".missing"))
        Assert.StartsWith("Error while computing hashcode for file " & f & ".missing", ex.Message)
    End Sub

    <Fact>
    Public Sub J39_SmallHelpers()
        ' The semicolon is replaced by a token so it cannot split CSV cells, and Semik_Revers
        ' restores it.
        Assert.Equal("a#Chr(59)#b", JF_CSV.Semik_Out("a;b"))
        Assert.Equal("a;b", JF_CSV.Semik_Revers(JF_CSV.Semik_Out("a;b")))
        ' A difference of 0.4 within tolerance 0.5 gives 0. A difference of 1 gives 1.0, and
        ' exactly 0.5 is not reported as differing.
        Assert.Equal(0.0, JF_Math.lengthDif(10, 10.4, 0.5))
        Assert.Equal(1.0, JF_Math.lengthDif(10, 11, 0.5))
        Assert.True(JF_Math.lengthDifBool(10, 11, 0.5))
        Assert.False(JF_Math.lengthDifBool(10, 10.5, 0.5))

        Dim rules As New List(Of JF_Replace_cls.ReplaceRule_cls) From {
            New JF_Replace_cls.ReplaceRule_cls With {.Active = True, .ReplFromStr = "a", .ReplToStr = "b"},
            New JF_Replace_cls.ReplaceRule_cls With {.Active = False, .ReplFromStr = "b", .ReplToStr = "x"},
            New JF_Replace_cls.ReplaceRule_cls With {.Active = True, .ReplFromStr = "bb", .ReplToStr = "c"}}
        ' Rules run in list order and inactive ones are skipped: 'aaab' becomes 'bbbb', the b-to-x
        ' rule is off, and 'bb' to 'c' gives 'cc'.
        Assert.Equal("cc", New JF_Replace_cls(rules).ReplaceExecute("aaab"))
        rules = New List(Of JF_Replace_cls.ReplaceRule_cls) From {
            New JF_Replace_cls.ReplaceRule_cls With {.ReplToStr = "x"},
            New JF_Replace_cls.ReplaceRule_cls With {.ReplFromStr = "-"}}
        ' The rule without a search text changes nothing, and the dash rule without a target text
        ' removes '-'.
        Assert.Equal("ab", New JF_Replace_cls(rules).ReplaceExecute("a-b"))

        Dim sb As New StringBuilder("ab  " & vbCrLf)
        ' Trailing blanks and the line break are both removed from the end.
        JF_StringBuilder.TrimEndBlankCrLf(sb)
        Assert.Equal("ab", sb.ToString)
        Assert.Equal("a, b", JF_ToolsList.ListOfStringAsString(New List(Of String) From {"a", "b"}, ", "))
        ' A Nothing list yields an empty string rather than an exception.
        Assert.Equal("", JF_ToolsList.ListOfStringAsString(Nothing, ", "))
    End Sub

    Private Class Position
        Inherits PropertyChangedNotifyingBase
        Private _posX As Integer
        ''' <summary>
        ''' ResetAlso names the computed property whose change must be reported together with PosX.
        ''' </summary>
        <ResetAlso("ActualPosX")>
        Public Property PosX As Integer
            Get
                Return _posX
            End Get
            Set(value As Integer)
                _posX = value
                ' Called without a name; the test shows the event reports 'PosX', so the setter's
                ' own name is used.
                OnPropertyChanged()
            End Set
        End Property
        Public ReadOnly Property ActualPosX As Integer
            Get
                ' Clamped at zero: 15 gives 5, and anything up to 10 gives 0.
                Return Math.Max(_posX - 10, 0)
            End Get
        End Property
    End Class

    <Fact>
    Public Sub J40_DependentPropertiesAreNotified()
        Dim p As New Position
        Dim changed As New List(Of String)
        AddHandler p.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        p.PosX = 15
        ' The dependent 'ActualPosX' is raised before 'PosX' itself.
        Assert.Equal({"ActualPosX", "PosX"}, changed)
        ' An empty name is passed through once, without notifying the dependent property.
        p.OnPropertyChanged("")
        Assert.Equal({"ActualPosX", "PosX", ""}, changed)
    End Sub

End Class
