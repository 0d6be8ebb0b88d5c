Imports ClosedXML.Excel

'''<summary>L10 Excel 帳票：テンプレートから FormatSlit で作った .xlsx を読み戻す</summary>
<Collection("DB")>
Public Class ExcelTests
    ''' <summary>
    ''' Each test instance gets its own temp folder, named with a new GUID, for its template and
    ''' outputs.
    ''' </summary>
    Private ReadOnly p_sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "ksmse_excel_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Screen.Watch()
        IO.Directory.CreateDirectory(p_sDir)
        Screen.Sql("DELETE FROM 担当マスタ")
        Screen.Sql("INSERT INTO 担当マスタ VALUES ('100','11','山田太郎'),('200','21','佐藤花子'),('100','12','山本一郎')")
    End Sub

    ''' <summary>
    ''' Row i of oRows goes to sheet row 3 + i and its element j to column 1 + j, so definitions
    ''' start at A3.
    ''' </summary>
    Private Shared Sub Rows(ByVal oSheet As IXLWorksheet, ByVal ParamArray oRows As String()())
        For i As Integer = 0 To oRows.Length - 1
            For j As Integer = 0 To oRows(i).Length - 1
                oSheet.Cell(3 + i, 1 + j).SetValue(oRows(i)(j))
            Next
        Next
    End Sub

    '''<summary>明細（PORT、1 ページ 2 行、ページ番号つき、改ページキー wsBreakKeys）と所属（LAND）の 2 セクションのテンプレート</summary>
    Private Function Template(Optional ByVal wsBreakKeys As String = "") As String
        Dim sFile As String = IO.Path.Combine(p_sDir, "template.xlsx")
        Using oBook As New XLWorkbook
            Dim oForm = oBook.AddWorksheet("帳票")
            oForm.Cell("A1").Value = "担当一覧"
            oForm.Cell("A2").Value = "コード"
            oForm.Cell("A2").Style.Font.Bold = True
            ' 明細 starts at A3 and runs down (PORT) inside the four-row block A1:D4, with its page
            ' number in D1 and breaks on wsBreakKeys; 所属 starts at F1 and runs across (LAND); both
            ' SQL strings carry [WHERE] for AddWhere.
            Rows(oBook.AddWorksheet("セクション定義"),
                 {"明細", "A3", "", "PORT", "2", wsBreakKeys, "D1", "[PAGENUM]/[MAXPAGE]頁", "A1:D4", "", "", "", "SELECT 所属コード, 担当コード, 担当名 FROM 担当マスタ WHERE 1 = 1 [WHERE] ORDER BY 所属コード, 担当コード"},
                 {"所属", "F1", "R1C6+R1C1-R1C1", "LAND", "", "", "", "", "", "", "", "", "SELECT コード, 名称 FROM 名称マスタ WHERE 分類 = '所属コード' [WHERE] ORDER BY コード"})
            Rows(oBook.AddWorksheet("項目定義"),
                 {"明細", "コード", "担当コード", "A3", "", "", "A2"},
                 {"明細", "名前", "担当名", "B3", "", "", ""},
                 {"所属", "所属", "コード", "F1", "", "", ""},
                 {"所属", "所属名", "名称", "F2", "", "", ""})
            ' Lists the sheets the test expects FormatSlit to make VeryHidden, this sheet among
            ' them.
            Rows(oBook.AddWorksheet("非表示シート"), {"セクション定義"}, {"項目定義"}, {"非表示シート"})
            oBook.SaveAs(sFile)
        End Using
        Return sFile
    End Function

    <Fact>
    Public Sub L10_FormatSlit_WritesTheSectionsPagesAndHidesTheDefinitions()
        ' Four more rows under 200 give seven detail rows, so four pages of two rows; each page is
        ' four rows tall, so pages start at rows 1, 5, 9 and 13, and page 2's rows are 7 and 8.
        Screen.Sql("INSERT INTO 担当マスタ VALUES ('200','22','b'),('200','23','c'),('200','24','d'),('200','25','e')")
        Dim sOut As String = IO.Path.Combine(p_sDir, "out.xlsx")
        Dim o As New CExcel
        Assert.True(o.Init())
        o.AddWhere("所属", "コード <> '300'")
        Assert.True(o.FormatSlit(Template(), sOut))
        Using oBook As New XLWorkbook(sOut)
            Dim oSheet = oBook.Worksheet("帳票_Formated")
            Assert.Equal({"11", "山田太郎", "12", "山本一郎"}, {oSheet.Cell("A3").GetString(), oSheet.Cell("B3").GetString(), oSheet.Cell("A4").GetString(), oSheet.Cell("B4").GetString()})
            Assert.Equal("担当一覧", oSheet.Cell("A5").GetString())
            Assert.Equal({"21", "佐藤花子"}, {oSheet.Cell("A7").GetString(), oSheet.Cell("B7").GetString()})
            ' The test expects A7 bold like the header A2, which the コード item names in its last
            ' field.
            Assert.True(oSheet.Cell("A7").Style.Font.Bold)
            Assert.Contains(4, oSheet.PageSetup.RowBreaks)
            Assert.Equal({"1/4頁", "2/4頁", "3/4頁", "4/4頁"}, {oSheet.Cell("D1").GetString(), oSheet.Cell("D5").GetString(), oSheet.Cell("D9").GetString(), oSheet.Cell("D13").GetString()})
            ' 所属 runs across from F1 with codes in row 1 and names in row 2; AddWhere leaves only
            ' 100 and 200, so H1 stays empty.
            Assert.Equal({"100", "200", ""}, {oSheet.Cell("F1").GetString(), oSheet.Cell("G1").GetString(), oSheet.Cell("H1").GetString()})
            Assert.Equal("営業部", oSheet.Cell("G2").GetString())
            For Each sName In {"セクション定義", "項目定義", "非表示シート"}
                Assert.Equal(XLWorksheetVisibility.VeryHidden, oBook.Worksheet(sName).Visibility)
            Next
            ' The formatted sheet 帳票_Formated is added to the four template sheets, making five.
            Assert.Equal(5, oBook.Worksheets.Count)
        End Using
    End Sub

    <Fact>
    Public Sub L10_FormatSlit_OnePageReport_BreakKeyPagesInTheTotal_AndAMissingTemplateIsRefused()
        Dim sOut As String = IO.Path.Combine(p_sDir, "one.xlsx")
        Dim o As New CExcel
        Assert.True(o.Init())
        ' Only the single 200 row is left, so the report is one page.
        o.AddWhere("明細", "所属コード = '200'")
        Assert.True(o.FormatSlit(Template(), sOut))
        Using oBook As New XLWorkbook(sOut)
            Assert.Equal("1/1頁", oBook.Worksheet("帳票_Formated").Cell("D1").GetString())
        End Using
        ' 所属 100 の 3 行で 2 ページ、200 の 1 行で改ページして 3 ページ目（行数割りなら 2）
        Screen.Sql("INSERT INTO 担当マスタ VALUES ('100','13','x')")
        Dim sBreak As String = IO.Path.Combine(p_sDir, "break.xlsx")
        Assert.True(New CExcel().FormatSlit(Template("所属コード"), sBreak))
        Using oBook As New XLWorkbook(sBreak)
            Dim oSheet = oBook.Worksheet("帳票_Formated")
            Assert.Equal({"13", "21"}, {oSheet.Cell("A7").GetString(), oSheet.Cell("A11").GetString()})
            Assert.Equal({"1/3頁", "2/3頁", "3/3頁"}, {oSheet.Cell("D1").GetString(), oSheet.Cell("D5").GetString(), oSheet.Cell("D9").GetString()})
        End Using
        ' A template that does not exist makes FormatSlit return False with a copy-failure dialog.
        Assert.False(New CExcel().FormatSlit(IO.Path.Combine(p_sDir, "none.xlsx"), IO.Path.Combine(p_sDir, "none_out.xlsx")))
        Assert.Contains(Screen.oDialogs, Function(s) s.Contains("ファイルのコピーに失敗しました"))
    End Sub

    <Fact>
    Public Sub L10_OpenCopySaveAsAndClose_AndASecondOpenIsRefused()
        Dim sFile As String = Template()
        Dim sCopy As String = IO.Path.Combine(p_sDir, "copy.xlsx")
        Dim o As New CExcel
        Assert.True(o.Init())
        Assert.True(o.OpenWorkBook(sFile))
        Assert.False(o.OpenWorkBook(sFile))
        Assert.True(o.CopySheet("帳票", "写し"))
        Assert.Equal("写し", o.GetLastSheet().Name)
        o.SelectSheet("写し")
        ' The indexer takes the column first: (1, 2) writes A2, as read back below.
        o(1, 2) = "値"
        Assert.True(o.SaveAs(sCopy))
        Assert.True(o.CloseWorkBook())
        Assert.True(o.Close())
        ' Print runs on a fresh CExcel with the saved copy and a sheet name; only its True result
        ' is checked.
        Assert.True(New CExcel().Print(sCopy, "写し"))
        Using oBook As New XLWorkbook(sCopy)
            Assert.Equal("値", oBook.Worksheet("写し").Cell("A2").GetString())
            Assert.Equal("担当一覧", oBook.Worksheet("写し").Cell("A1").GetString())
        End Using
        ' The template file itself never gains the copied sheet, since the copy was saved under
        ' another name.
        Using oBook As New XLWorkbook(sFile)
            Assert.False(oBook.Worksheets.Contains("写し"))
        End Using
    End Sub
End Class
