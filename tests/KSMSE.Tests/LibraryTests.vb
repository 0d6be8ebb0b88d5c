'''<summary>L1 起動と設定、L4 連番、L5 SQL 部品を PostgreSQL 上で</summary>
<Collection("DB")>
Public Class LibraryTests
    Public Sub New()
        ' Watch clears dialogs captured by earlier tests, so the dialog assertions here only see
        ' this test's messages.
        Screen.Watch()
        Screen.Sql("DELETE FROM 担当マスタ")
        Screen.Sql("INSERT INTO 担当マスタ VALUES ('100','11','山田太郎'),('200','21','佐藤花子')")
    End Sub

    <Fact>
    Public Sub L1_Properties_LayerAllThenSystemThenExe()
        Screen.Sql("DELETE FROM プロパティマスタ WHERE プロパティ名 LIKE 'T_%'")
        Dim sExe As String = CApp.ExeName()
        ' The property rows are: ALL for every name, DIRECTCLIENT/ALL for T_2 and T_3,
        ' DIRECTCLIENT with this exe for T_3, and SERVER for T_1. The expected values show the
        ' rule: a system row overrides ALL, an exe row overrides the system row, and rows for
        ' other systems (SERVER) are ignored.
        Screen.Sql("INSERT INTO プロパティマスタ VALUES ('ALL','ALL','T_1','all'),('ALL','ALL','T_2','all'),('ALL','ALL','T_3','all')," &
                   "('DIRECTCLIENT','ALL','T_2','sys'),('DIRECTCLIENT','ALL','T_3','sys'),('DIRECTCLIENT','" & sExe & "','T_3','exe'),('SERVER','ALL','T_1','other')")
        Dim o As New CProperty
        o.LoadDB()
        Assert.Equal({"all", "sys", "exe"}, {o("T_1"), o("T_2"), o("T_3")})
        ' An unknown key gives an empty string instead of throwing.
        Assert.Equal("", o("T_none"))
        ' This cleanup runs only when the assertions pass; the delete at the start of the test
        ' removes anything left behind.
        Screen.Sql("DELETE FROM プロパティマスタ WHERE プロパティ名 LIKE 'T_%'")
    End Sub

    <Fact>
    Public Sub L1_ExeName_OfAProgramUnderAJapaneseFolder()
        ' The GUID suffix gives each run a fresh folder, so the copy below does not collide with
        ' an earlier one.
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "業務フォルダ_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim sExe As String = IO.Path.Combine(sDir, "業務A.exe")
        IO.File.Copy(GetType(Screen).Assembly.Location, sExe)
        ' ApplicationBase points at the test output folder so the new domain can resolve the
        ' program's libraries. Running the copied exe there makes it that domain's entry assembly.
        Dim oDomain As AppDomain = AppDomain.CreateDomain("jp", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory})
        Try
            oDomain.ExecuteAssembly(sExe)
            ' ExeName must be read inside the other domain; domain data carries the string back.
            ' The expected value is the file name without its extension.
            oDomain.DoCallBack(AddressOf ExeNameIntoDomainData)
            Assert.Equal("業務A", oDomain.GetData("ExeName"))
        Finally
            ' Unloading in Finally releases the domain even when the assertion fails.
            AppDomain.Unload(oDomain)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so the callback has no instance that would have to be marshalled into the other
    ''' domain.
    ''' </summary>
    Private Shared Sub ExeNameIntoDomainData()
        AppDomain.CurrentDomain.SetData("ExeName", CApp.ExeName())
    End Sub

    <Fact>
    Public Sub L1_SysConfig_DecodesEncryptedValuesAndReportsAMissingFile()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "l1_sys.config")
        ' The SECRET value is written as CEncry.Encode output with encrypted="yes", so load must
        ' decode it; PLAIN is read as written.
        IO.File.WriteAllText(sFile, "<configuration><settings>" &
            "<setting name=""PLAIN""><value>abc</value></setting>" &
            "<setting name=""SECRET"" encrypted=""yes""><value>" & CEncry.Encode("ksmse") & "</value></setting>" &
            "</settings></configuration>")
        Dim o As New CProperty
        o.load(sFile)
        Assert.Equal("abc", o("PLAIN"))
        Assert.Equal("ksmse", o("SECRET"))
        ' A missing file is reported in a dialog that names the path. Values already loaded stay
        ' in place, as the PLAIN check after this shows.
        o.load(sFile & ".none")
        Assert.Contains(Screen.oDialogs, Function(s) s.Contains(".noneが存在しません。"))
        Assert.Equal("abc", o("PLAIN"))
    End Sub

    <Fact>
    Public Sub L1_RefusedConnectionIsReported()
        ' A wrong password makes Open return False and show a dialog instead of throwing.
        Assert.False(New CDBPostgreSQL().Open("localhost", "ksmse", "ksmse", "wrong"))
        Assert.Contains(Screen.oDialogs, Function(s) s.Contains("DBオープンエラー"))
    End Sub

    <Fact>
    Public Sub L4_GetSeq_StartsAtMinimumCountsUpWrapsAndFormats()
        Screen.Sql("DELETE FROM 連番管理マスタ WHERE 連番種別 = 'T_SEQ'")
        ' Judging by the expected results, 3, 5 and 7 act as counter width, first value and last
        ' value. The format tokens take the type, the given date and the padded counter, so four
        ' calls give 005, 006, 007 and then wrap back to 005.
        Screen.Sql("INSERT INTO 連番管理マスタ VALUES ('T_SEQ','00000000',NULL,3,5,7,'[TYPE]-[YMD]-[SEQ]')")
        Dim oSeq = Enumerable.Range(0, 4).Select(Function(i) CSeq.GetSeq("T_SEQ", "20260101")).ToArray()
        Assert.Equal({"T_SEQ-20260101-005", "T_SEQ-20260101-006", "T_SEQ-20260101-007", "T_SEQ-20260101-005"}, oSeq)
        ' A different date starts its own counter at the first value.
        Assert.Equal("T_SEQ-20260102-005", CSeq.GetSeq("T_SEQ", "20260102"))
        ' GetSeq ends with no transaction open when none was open before the call.
        Assert.Equal(IDB.enum_TransactionStatus.No, CApp.DB.GetTransactionStatus())
        ' Without a date argument the database's current date is used. It sits at characters 7 to
        ' 14, just after "T_SEQ-".
        Assert.Equal(Screen.Scalar("SELECT to_char(now(), 'YYYYMMDD')"), Str.Mid(CSeq.GetSeq("T_SEQ"), 7, 8))
        ' Only the format on the 00000000 row changes. The next call uses that new format but
        ' continues the counter already kept for that date (006), so the format comes from that
        ' row while each date keeps its own count. [YM] takes the first six digits of the date.
        Screen.Sql("UPDATE 連番管理マスタ SET フォーマット = '[YM]-[SEQ]' WHERE 連番種別 = 'T_SEQ' AND 採番年月日 = '00000000'")
        Assert.Equal("202601-006", CSeq.GetSeq("T_SEQ", "20260102"))
    End Sub

    <Fact>
    Public Sub L4_GetSeq_LeavesTheCallersTransactionOpen()
        Screen.Sql("DELETE FROM 連番管理マスタ WHERE 連番種別 = 'T_SEQ'")
        Screen.Sql("INSERT INTO 連番管理マスタ VALUES ('T_SEQ','00000000',NULL,2,1,99,NULL)")
        CApp.DB.BeginTS()
        ' With width 2 and first value 1 the first number is "01". The caller's transaction stays
        ' open, as the next assertion shows.
        Assert.Equal("01", CSeq.GetSeq("T_SEQ", "20260101"))
        Assert.Equal(IDB.enum_TransactionStatus.InTransaction, CApp.DB.GetTransactionStatus())
        CApp.DB.RollBackTS()
        ' Rolling back also removed the counter row written inside the transaction, so the same
        ' number is issued again.
        Assert.Equal("01", CSeq.GetSeq("T_SEQ", "20260101"))
    End Sub

    <Fact>
    Public Sub L4_GetSeq_FailuresReportAndGiveEmpty_AndTheNextCallWorks()
        ' An undefined sequence type returns an empty string and reports the missing definition.
        Assert.Equal("", CSeq.GetSeq("T_NODEF", "20260101"))
        Assert.Contains(Screen.oDialogs, Function(s) s.Contains("連番管理マスタに連番種別の定義"))
        Screen.Sql("DELETE FROM 連番管理マスタ WHERE 連番種別 = 'T_SEQ'")
        Screen.Sql("INSERT INTO 連番管理マスタ VALUES ('T_SEQ','00000000',NULL,2,1,99,NULL)")
        ' A date one character too long makes adding the counter row fail. GetSeq reports this,
        ' returns empty, and leaves bHasErrors False, so the valid call that follows still
        ' succeeds.
        Assert.Equal("", CSeq.GetSeq("T_SEQ", "202601011"))
        Assert.Contains(Screen.oDialogs, Function(s) s.Contains("連番の追加に失敗しました"))
        Assert.False(CApp.DB.bHasErrors)
        Assert.Equal("01", CSeq.GetSeq("T_SEQ", "20260101"))
    End Sub

    <Fact>
    Public Sub L5_CSql_BuildsInsertUpdateAndInsertSelectThatRun()
        Dim o As New CSql
        o.InitIns("担当マスタ", CSql.enum_InsMode.INSERT)
        o.AddIns("所属コード", "300")
        o.AddIns("担当コード", "31")
        ' The value contains a single quote, so the insert only runs if AddIns escapes string
        ' values.
        o.AddIns("担当名", "O'Brien")
        Assert.True(CApp.DB.Execute(o.getSql()))

        o = New CSql
        o.InitIns("担当マスタ", CSql.enum_InsMode.UPDATE)
        o.AddIns("担当名", "鈴木")
        o.AddIns("担当コード", New Num(32))
        o.getSql()
        o.Add("WHERE 担当コード = '31'")
        ' A Num value is written without quotes (=32). Add puts the WHERE clause on a new line
        ' after the SQL built by getSql.
        Assert.Contains("担当コード=32" & vbCrLf & "WHERE", o.Val)
        ' Execute accepts the CSql object itself as well as a string.
        Assert.True(CApp.DB.Execute(o))

        o = New CSql
        ' INSERTINTOSELECT takes its source table from the third argument. Each AddInsCol pairs a
        ' target column with a source expression, including the literal '99'.
        o.InitIns("担当マスタ", CSql.enum_InsMode.INSERTINTOSELECT, "名称マスタ")
        o.AddInsCol("所属コード", "コード")
        o.AddInsCol("担当コード", "'99'")
        o.AddInsCol("担当名", "名称")
        o.getSql()
        o.Add("WHERE 分類 = '所属コード' AND コード = '100'")
        Assert.True(CApp.DB.Execute(o))
        Assert.Equal("100:11:山田太郎,100:99:総務部,200:21:佐藤花子,300:32:鈴木",
            Screen.Scalar("SELECT string_agg(所属コード || ':' || 担当コード || ':' || 担当名, ',' ORDER BY 所属コード, 担当コード) FROM 担当マスタ"))
        ' A CSql compares equal to a String with the same text.
        Assert.True(New CSql("SELECT 1") = "SELECT 1")
    End Sub

    <Fact>
    Public Sub L5_ExecFile_RunsTheFileWithItsReplacements()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "l5_exec.sql")
        ' The file's placeholders are replaced with the registered values as plain text before the
        ' statement runs.
        IO.File.WriteAllText(sFile, "UPDATE 担当マスタ SET 担当名 = '[NAME]' WHERE 担当コード = '[CD]'")
        Dim o As New CSql
        o.AddExecFileParameter("[NAME]", "変更")
        o.AddExecFileParameter("[CD]", "21")
        Assert.True(o.ExecFile(sFile))
        Assert.Equal("変更", Screen.Scalar("SELECT 担当名 FROM 担当マスタ WHERE 担当コード = '21'"))
    End Sub

    <Fact>
    Public Sub L5_CSqlParser_SplitsClausesAndReadsColumnsOfAJoin()
        Dim o As New CSqlParser("SELECT T.担当コード AS CD, M.名称 AS 所属名 FROM 担当マスタ T LEFT JOIN 名称マスタ M ON (M.分類 = '所属コード' AND M.コード = T.所属コード) WHERE T.所属コード = '100' ORDER BY T.担当コード")
        Assert.True(o.bSuccess)
        ' The clauses are split at their keywords and keep the text as written; only WHERE needs
        ' Trim, because trailing space remains before ORDER BY.
        Assert.StartsWith("FROM 担当マスタ T LEFT JOIN", o.sFrom.Val)
        Assert.Equal("WHERE T.所属コード = '100'", o.sWhere.Val.Trim())
        Assert.Equal("ORDER BY T.担当コード", o.sOrderby.Val)
        Assert.Equal(2, o.Count())
        ' Column names come from the AS aliases in the select list; the length, width and
        ' full-width facts are read for the columns those aliases stand for.
        Assert.Equal({"CD", "所属名"}, {o(0).ColumnName, o(1).ColumnName})
        Assert.Equal(10, o(0).MaxLength)
        Assert.Equal(3, o(1).iDispLength)
        Assert.Equal(IDBCol.enum_Zenkaku.Yes, o(1).eZenkaku)
        ' Without schema lookup, "SELECT 1" is not parsed successfully.
        Assert.False(New CSqlParser("SELECT 1", CSqlParser.enum_WithSchema.No).bSuccess)
    End Sub

    <Fact>
    Public Sub L5_CSqlParser_ReadsALowerCaseStatementWithBracketsANumberColumnAndItsLiteral()
        Screen.Sql("DELETE FROM 名称マスタ WHERE 分類 = 't_low'")
        ' These rows are inserted first so that the widths the parser reports for this query have
        ' fixed values.
        Screen.Sql("INSERT INTO 名称マスタ VALUES ('t_low','10','x'),('t_low','2','y')")
        Dim o As New CSqlParser("select basecd, count(*) as cnt from (select コード as basecd, 分類 from 名称マスタ) m where 分類 = 't_low' group by basecd having count(*) >= 1 order by basecd")
        Assert.True(o.bSuccess)
        ' Lowercase keywords are recognised. The WHERE inside the parenthesised subquery is not
        ' taken as a clause, and clause text keeps its original case.
        Assert.Equal({"where 分類 = 't_low'", "having count(*) >= 1", "order by basecd"}, {o.sWhere.Val, o.sHaving.Val, o.sOrderby.Val})
        ' Column names are returned in upper case even though the statement is written in lower
        ' case.
        Assert.Equal({"BASECD", "CNT"}, {o(0).ColumnName, o(1).ColumnName})
        Assert.Equal({2, 1}, {o(0).iDispLength, o(1).iDispLength})
        ' Parsing this statement raises no dialog.
        Assert.Empty(Screen.oDialogs)
    End Sub
End Class
