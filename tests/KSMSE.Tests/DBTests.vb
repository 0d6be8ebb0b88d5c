'''<summary>L2/L3 IDB：同じ呼び出しを CDBPostgreSQL と CDBOracle（Oracle の代替で PostgreSQL へ）の両方で</summary>
<Collection("DB")>
Public Class DBTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the same three T_DB
    ''' rows, the third with a NULL name.
    ''' </summary>
    Public Sub New()
        Screen.Watch()
        Screen.Sql("DELETE FROM 名称マスタ WHERE 分類 = 'T_DB'")
        Screen.Sql("INSERT INTO 名称マスタ VALUES ('T_DB','1','一'),('T_DB','2','二'),('T_DB','3',NULL)")
    End Sub

    ''' <summary>
    ''' Both backends open with the same arguments, and a failed Open fails the test at once rather
    ''' than in a later call.
    ''' </summary>
    Private Shared Function Connect(ByVal sType As String) As IDB
        If sType = "Oracle" Then
            Dim o As New CDBOracle
            Assert.True(o.Open("localhost", "ksmse", "ksmse", "ksmse"))
            Return o
        End If
        Dim p As New CDBPostgreSQL
        Assert.True(p.Open("localhost", "ksmse", "ksmse", "ksmse"))
        Return p
    End Function

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub Cursor_FetchesEveryRowUnderTheDefaultName(ByVal sType As String)
        Dim oDB = Connect(sType)
        Dim sCur As String = "DefCur"
        ' The cursor name is passed by reference: the test passes DefCur and expects it back as
        ' CApp.ExeName(), the default name that the unnamed Fetch and CloseCur below then use.
        Assert.True(oDB.OpenCur("SELECT コード FROM 名称マスタ WHERE 分類 = 'T_DB' ORDER BY コード", sCur))
        Assert.Equal(CApp.ExeName(), sCur)
        Dim oCodes As New List(Of String)
        Do While oDB.Fetch()
            oCodes.Add(oDB("コード").Str)
        Loop
        Assert.True(oDB.CloseCur())
        Assert.Equal({"1", "2", "3"}, oCodes.ToArray())
        ' A single-row read after CloseCur shows the connection is still usable once the cursor is
        ' gone.
        Assert.True(oDB.GetRecord("SELECT 名称 FROM 名称マスタ WHERE 分類 = 'T_DB' AND コード = '2'"))
        oDB.Close()
    End Sub

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub GetRecord_GivesTypedValuesAndNulls(ByVal sType As String)
        Dim oDB = Connect(sType)
        Assert.True(oDB.GetRecord("SELECT 'abc'::varchar AS S, 12.5::numeric AS N, 7::int4 AS I, 8::int8 AS L, NULL::varchar AS Z, '2026-01-02 03:04:05'::timestamp AS D"))
        Assert.Equal("abc", oDB("S").Str.Val)
        Assert.Equal(12.5, oDB("N").Num)
        Assert.Equal(7, oDB("I").iNum)
        Assert.Equal(8L, oDB("L").lNum)
        Assert.Equal(6, oDB.ColsCount())
        Assert.Equal("", oDB("Z").Str.Val)
        ' Index 5 is the sixth column, D, whose buffer holds yyyy/MM/dd HH:mm:ss; DateYMD and
        ' DateHMS split it and are reached late-bound through CObj.
        Assert.Equal("2026/01/02 03:04:05", oDB(5).getBufferVal)
        Assert.Equal({"2026/01/02", "03:04:05"}, {CObj(oDB(5)).DateYMD.Val, CObj(oDB(5)).DateHMS.Val})
        Assert.False(oDB.GetRecord("SELECT コード FROM 名称マスタ WHERE 分類 = 'T_NONE'"))
        Assert.True(oDB.Execute("UPDATE 名称マスタ SET 名称 = '一' WHERE 分類 = 'T_DB' AND コード = '1'"))
        oDB.Close()
    End Sub

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub Execute_OnNoRowsOracleSaysFalseAndPostgreSQLTrue(ByVal sType As String)
        Dim oDB = Connect(sType)
        Assert.True(oDB.Execute("UPDATE 名称マスタ SET 名称 = '壱' WHERE 分類 = 'T_DB' AND コード = '1'"))
        ' For an UPDATE that matches no rows, the expected result is True only for PostgreSQL,
        ' because CDBOracle reports zero affected rows as False.
        Assert.Equal(sType = "PostgreSQL", oDB.Execute("UPDATE 名称マスタ SET 名称 = 'x' WHERE 分類 = 'T_NONE'"))
        Assert.Equal("壱", Screen.Scalar("SELECT 名称 FROM 名称マスタ WHERE 分類 = 'T_DB' AND コード = '1'"))
        oDB.Close()
    End Sub

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub Transaction_RollsBackAndCommits(ByVal sType As String)
        Dim oDB = Connect(sType)
        oDB.BeginTS()
        Assert.Equal(IDB.enum_TransactionStatus.InTransaction, oDB.GetTransactionStatus())
        oDB.Execute("DELETE FROM 名称マスタ WHERE 分類 = 'T_DB' AND コード = '1'")
        oDB.RollBackTS()
        ' After RollBackTS the deleted row is back, so the count stays 3; the committed delete
        ' below brings it to 2.
        Assert.Equal("3", Screen.Scalar("SELECT count(*) FROM 名称マスタ WHERE 分類 = 'T_DB'"))
        oDB.BeginTS()
        oDB.Execute("DELETE FROM 名称マスタ WHERE 分類 = 'T_DB' AND コード = '1'")
        oDB.CommitTS()
        Assert.Equal(IDB.enum_TransactionStatus.No, oDB.GetTransactionStatus())
        Assert.Equal("2", Screen.Scalar("SELECT count(*) FROM 名称マスタ WHERE 分類 = 'T_DB'"))
        ' Closing in a transaction rolls it back; the same object opens again and reads.
        oDB.BeginTS()
        oDB.Execute("DELETE FROM 名称マスタ WHERE 分類 = 'T_DB'")
        Assert.True(oDB.Close())
        Assert.Equal("2", Screen.Scalar("SELECT count(*) FROM 名称マスタ WHERE 分類 = 'T_DB'"))
        ' Open is called late-bound on the object just closed, which shows Close leaves it
        ' reusable; the cursor is then opened and fetched by the name T.
        Assert.True(CObj(oDB).Open("localhost", "ksmse", "ksmse", "ksmse"))
        Assert.True(oDB.OpenCur("SELECT コード FROM 名称マスタ WHERE 分類 = 'T_DB'", "T") AndAlso oDB.Fetch("T"))
        oDB.Close()
    End Sub

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub SysDateAndExecGrp(ByVal sType As String)
        Dim oDB = Connect(sType)
        Assert.Equal(Screen.Scalar("SELECT to_char(now(), 'YYYY/MM/DD')"), oDB.getSysDate())
        oDB.ExecGrpInit()
        oDB.ExecGrpAdd("UPDATE 名称マスタ SET 名称 = 'a' WHERE 分類 = 'T_DB' AND コード = '1'")
        oDB.ExecGrpAdd("DELETE FROM 名称マスタ WHERE 分類 = 'T_DB' AND コード = '2'")
        Assert.True(oDB.ExecGrp())
        ' Row 1 is now named a, row 2 is gone and row 3's name is NULL, which string_agg skips, so
        ' the result is just a.
        Assert.Equal("a", Screen.Scalar("SELECT string_agg(名称, ',') FROM 名称マスタ WHERE 分類 = 'T_DB'"))
        oDB.Close()
    End Sub

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub Datatable_FillsAndUpdatesThroughTheAdapter(ByVal sType As String)
        Dim oDB = Connect(sType)
        ' CDatatable takes only SQL, so CApp.DB is pointed at the backend under test and put back
        ' in Finally even when an assert fails.
        Dim oApp As IDB = CApp.DB
        CApp.DB = oDB
        Try
            Dim o As New CDatatable("SELECT 分類, コード, 名称 FROM 名称マスタ WHERE 分類 = 'T_DB' ORDER BY コード")
            Assert.Equal(3, o.Count())
            Assert.Equal("3", New CDataview(o) With {.Sort = "コード DESC"}("コード"))
            ' Row index 1 is code 2 and is renamed, row 0 (code 1) is deleted and code 4 is added;
            ' Update writes all three, and coalesce shows code 3's NULL name as empty.
            o("名称", 1) = "弐"
            o.Rows(0).Delete()
            Dim oNew = o.NewRow()
            oNew("分類") = "T_DB" : oNew("コード") = "4" : oNew("名称") = "四"
            o.Rows.Add(oNew)
            o.Update()
        Finally
            CApp.DB = oApp
        End Try
        Assert.Equal("2:弐,3:,4:四", Screen.Scalar("SELECT string_agg(コード || ':' || coalesce(名称, ''), ',' ORDER BY コード) FROM 名称マスタ WHERE 分類 = 'T_DB'"))
        oDB.Close()
    End Sub

    <Theory, InlineData("PostgreSQL"), InlineData("Oracle")>
    Public Sub Error_IsReportedWithItsSqlAndTheGuardIsCleared(ByVal sType As String)
        Dim oDB = Connect(sType)
        Dim sSql As String = "UPDATE 無いテーブル SET a = 1"
        ' The failing statement must raise a dialog, stay readable through GetPrevSql and leave
        ' bHasErrors cleared, so the next GetRecord still runs.
        Assert.False(oDB.Execute(sSql))
        Assert.Contains(Screen.oDialogs, Function(s) s.Contains("DB Execute エラー"))
        Assert.Equal(sSql, oDB.GetPrevSql())
        Assert.False(oDB.bHasErrors)
        Assert.True(oDB.GetRecord("SELECT 1 AS X"))
        oDB.Close()
    End Sub

    <Fact>
    Public Sub ServerInitOpensBothConnectionsThroughTheOracleStandIn()
        ' CApp.Init replaces four shared settings, so they are saved first and restored in Finally
        ' for the other tests in the DB collection.
        Dim oDB As IDB = CApp.DB, oLog As IDB = CApp.oLogDB, eMode = CApp.eSystemID, oProp = CApp.oProperty
        Try
            Assert.True(CApp.Init(CApp.enum_SystemID.Server))
            Assert.IsType(Of CDBOracle)(CApp.DB)
            Assert.IsType(Of CDBOracle)(CApp.oLogDB)
            ' The main and log connections must be separate CDBOracle objects.
            Assert.NotSame(CApp.DB, CApp.oLogDB)
            Assert.Equal("ksmse", CApp.oProperty("DBSERVICE"))
            Assert.Equal(14, CApp.sSessionID.Len)
        Finally
            CApp.DB = oDB : CApp.oLogDB = oLog : CApp.eSystemID = eMode : CApp.oProperty = oProp
        End Try
    End Sub
End Class
