Imports KSMSE010

'''<summary>担当マスタ保守：画面をプログラムと同じく開き、F キーと入力で各ジョブを通す</summary>
<Collection("DB")>
Public Class KSMSE010Tests
    ' 明細の列（frmKSMSE010.eBody の順）
    Private Const SyozokuCD As Integer = 0
    Private Const SyozokuName As Integer = 1
    Private Const TantoCD As Integer = 2
    Private Const TantoName As Integer = 3

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the same three rows:
    ''' two under 100 and one under 200. In key order these are 100/11, 100/12 and 200/21, which the
    ''' order and row-index assertions below depend on. The DB collection keeps these tests from
    ''' running in parallel with the other classes that share the table.
    ''' </summary>
    Public Sub New()
        Screen.Sql("DELETE FROM 担当マスタ")
        Screen.Sql("INSERT INTO 担当マスタ VALUES ('100','11','山田太郎'),('200','21','佐藤花子'),('100','12','山本一郎')")
    End Sub

    ''' <summary>
    ''' Reads the form's non-public oAry property by reflection. The cast throws if that property
    ''' holds anything other than a CIAry.
    ''' </summary>
    Private Shared Function Ary(ByVal oFrm As frmKSMSE010) As CIAry
        Return CType(Screen.Member(oFrm, "oAry"), CIAry)
    End Function

    ''' <summary>
    ''' oCtlAry is indexed by column and then by screen line, so iLine is a row on the visible
    ''' panel, not a data row. The scroll test depends on that difference.
    ''' </summary>
    Private Shared Function Cell(ByVal oFrm As frmKSMSE010, ByVal iCol As Integer, ByVal iLine As Integer) As Control
        Return CType(Ary(oFrm).oCtlAry(iCol)(iLine), Control)
    End Function

    ''' <summary>
    ''' With searchAllChildren True, controls nested in panels are found too; indexing (0) throws
    ''' when no control has that name.
    ''' </summary>
    Private Shared Function Combo(ByVal oFrm As frmKSMSE010, ByVal sName As String) As CComboBox
        Return CType(oFrm.Controls.Find(sName, True)(0), CComboBox)
    End Function

    '''<summary>入力欄に打ち込んで Enter で次へ進む</summary>
    Private Shared Sub Type(ByVal oFrm As frmKSMSE010, ByVal iCol As Integer, ByVal iLine As Integer, ByVal sText As String)
        Dim oCtl As Control = Cell(oFrm, iCol, iLine)
        ' Focus is given and its events are pumped before the text changes, so the cell's enter
        ' handling runs first, as it would for a user.
        oCtl.Focus()
        Application.DoEvents()
        oCtl.Text = sText
        ' Enter goes through the form's key handlers, which validate the cell and move focus as
        ' they would for a real keystroke.
        Screen.Key(oFrm, Keys.Enter)
    End Sub

    '''<summary>一覧に載った担当コード（空の追加行を除く）</summary>
    Private Shared Function Listed(ByVal oFrm As frmKSMSE010) As String()
        Dim oAry = Ary(oFrm)
        ' Reads the code of every buffered data row up to getMaxBuff, not just the visible ones.
        ' Blank codes are dropped so the empty row kept for adding entries is not counted.
        Return Enumerable.Range(0, oAry.oBuffer.getMaxBuff()).Select(Function(i) oAry(TantoCD, i).Val).Where(Function(s) s <> "").ToArray()
    End Function

    Private Shared Function Rows() As String
        ' string_agg with ORDER BY turns the whole table into one fixed "dept:person:name" string,
        ' so a single Assert.Equal checks the entire table state.
        Return Screen.Scalar("SELECT string_agg(所属コード || ':' || 担当コード || ':' || 担当名, ',' ORDER BY 所属コード, 担当コード) FROM 担当マスタ")
    End Function

    <Fact>
    Public Sub K1_Start_OpensTitledWindowWithFKeysAndFilledFilters()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Assert.StartsWith("担当マスタ保守 - ", oFrm.Text)
            Assert.False(CApp.sSessionID.IsSP())
            Dim oButtons = oFrm.Controls.Find("cmdF03", True).Concat(oFrm.Controls.Find("cmdF06", True)) _
                .Concat(oFrm.Controls.Find("cmdF08", True)).Concat(oFrm.Controls.Find("cmdF09", True))
            Assert.Equal({"F3 表示", "F6 更新", "F8 終了", "F9 行削除"}, oButtons.Select(Function(b) b.Text.Trim()).ToArray())
            Assert.False(oFrm.Controls.Find("cmdF01", True)(0).Enabled)
            Dim oItems = Combo(oFrm, "cmbHSyozokuCD").Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
            Assert.Contains("100:総務部", oItems)
            ' The code filter starts with an empty "no filter" entry, followed by the distinct
            ' seeded codes in ascending order.
            Assert.Equal({"", "11", "12", "21"}, Combo(oFrm, "cmbHTantoCD").Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
            Assert.Contains("佐藤花子", Combo(oFrm, "cmbHTantoName").Items.Cast(Of Object).Select(Function(o) o.ToString()))
            ' The designed row controls in the panel give way to their rows.
            Assert.Empty(oFrm.Controls.Find("txtSyozokuCD", True).Concat(oFrm.Controls.Find("lblSyozokuName", True)))
        End Using
    End Sub

    <Fact>
    Public Sub K2_F3_ListsRowsWithNamesInKeyOrder()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            ' With every filter empty, F3 lists all three rows sorted by department code and then
            ' person code. The department-name column is filled in for each row.
            Screen.Key(oFrm, Keys.F3)
            Dim oAry = Ary(oFrm)
            Assert.Equal({"100", "100", "200"}, {oAry(SyozokuCD, 0).Val, oAry(SyozokuCD, 1).Val, oAry(SyozokuCD, 2).Val})
            Assert.Equal({"11", "12", "21"}, {oAry(TantoCD, 0).Val, oAry(TantoCD, 1).Val, oAry(TantoCD, 2).Val})
            Assert.Equal("営業部", Cell(oFrm, SyozokuName, 2).Text)
        End Using
    End Sub

    <Fact>
    Public Sub K2_F3_FiltersByCodesAndNamePrefix()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Dim oName = Combo(oFrm, "cmbHTantoName")
            oName.Text = "山本"
            Screen.Key(oFrm, Keys.F3)
            ' The name filter works as a prefix match, so only the row whose name starts with the
            ' typed text remains.
            Assert.Equal({"12"}, Listed(oFrm))

            oName.Text = ""
            Dim oSyozoku = Combo(oFrm, "cmbHSyozokuCD")
            ' Combo items read "code:name", so the entry for department 200 is found by its
            ' leading code.
            oSyozoku.SelectedIndex = oSyozoku.Items.Cast(Of Object).ToList().FindIndex(Function(o) o.ToString().StartsWith("200"))
            Screen.Key(oFrm, Keys.F3)
            Assert.Equal({"21"}, Listed(oFrm))

            ' Index 0 is the empty entry, which removes the filter; all three rows come back.
            oSyozoku.SelectedIndex = 0
            Screen.Key(oFrm, Keys.F3)
            Assert.Equal({"11", "12", "21"}, Listed(oFrm))
        End Using
    End Sub

    <Fact>
    Public Sub K2_ScrollBar_PagesThroughMoreRowsThanThePanelShows()
        ' Adds 40 rows (codes 30 to 69) under department 300, making 43 rows in all. That is more
        ' than the panel shows, as the next assertion on iLines checks.
        For i As Integer = 30 To 69
            Screen.Sql("INSERT INTO 担当マスタ VALUES ('300','" & i & "','担当" & i & "')")
        Next
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Screen.Key(oFrm, Keys.F3)
            Dim oAry = Ary(oFrm)
            Assert.True(oAry.iLines < 43)
            oAry.oVscrBar.Value = oAry.iLines
            Application.DoEvents()
            Assert.Equal(oAry(TantoCD, oAry.iLines).Val, Cell(oFrm, TantoCD, 0).Text)
            oAry(TantoName, oAry.iLines + 1) = New Str("変更")
            Assert.Equal("変更", Cell(oFrm, TantoName, 1).Text)
            oAry.iCurScreenLine = -1
            Assert.True(oAry.Disp(oAry.iLines))
            Assert.Equal(0, oAry.iCurScreenLine)
        End Using
    End Sub

    <Fact>
    Public Sub K3_K4_NewRowTakesItsNameAndF6InsertsIt()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Screen.Key(oFrm, Keys.F3)
            ' Row 3 is the empty add row below the three listed rows. A valid department code
            ' followed by Enter fills in the department name and moves focus to the person-code
            ' cell.
            Type(oFrm, SyozokuCD, 3, "300")
            Assert.Equal("製造部", Cell(oFrm, SyozokuName, 3).Text)
            Assert.Same(Cell(oFrm, TantoCD, 3), oFrm.ActiveControl)
            Type(oFrm, TantoCD, 3, "31")
            Type(oFrm, TantoName, 3, "鈴木")
            Screen.Key(oFrm, Keys.F6)
            ' Screen's timer records each dialog as "title:text" and closes it, so the update
            ' confirmation shows up here.
            Assert.Contains("情報:更新しました。", Screen.oDialogs)
            Assert.Equal("100:11:山田太郎,100:12:山本一郎,200:21:佐藤花子,300:31:鈴木", Rows())
            ' After the save the row still shows its looked-up department name.
            Assert.Equal("製造部", Cell(oFrm, SyozokuName, 3).Text)
        End Using
    End Sub

    <Fact>
    Public Sub K3_UnknownCodeIsRefusedAndF6WritesNothing()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Screen.Key(oFrm, Keys.F3)
            ' Editing row 0 leaves a valid pending change. The invalid code on row 3 then keeps
            ' focus there and sets an error on that cell.
            Type(oFrm, TantoName, 0, "山田花子")
            Type(oFrm, SyozokuCD, 3, "999")
            Dim oCode = Cell(oFrm, SyozokuCD, 3)
            Assert.Same(oCode, oFrm.ActiveControl)
            Assert.Equal("コードが無効です。", CType(oFrm, CForm).oErrorProvider.GetError(oCode))
            Screen.Key(oFrm, Keys.F6)
            Assert.DoesNotContain("情報:更新しました。", Screen.oDialogs)
            ' The table is unchanged, so F6 also dropped the valid edit on row 0 while the error
            ' on row 3 remained.
            Assert.Equal("100:11:山田太郎,100:12:山本一郎,200:21:佐藤花子", Rows())
        End Using
    End Sub

    <Fact>
    Public Sub K4_F6_UpdatesAnEditedRow()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Screen.Key(oFrm, Keys.F3)
            Type(oFrm, TantoName, 1, "山本二郎")
            Type(oFrm, TantoCD, 2, "22")
            Screen.Key(oFrm, Keys.F6)
            ' A name change and a code change are each written back. Row 200/21 becomes 200/22
            ' without leaving an old row behind.
            Assert.Equal("100:11:山田太郎,100:12:山本二郎,200:22:佐藤花子", Rows())
        End Using
    End Sub

    <Fact>
    Public Sub K5_F9ThenF6_DeletesTheCurrentRow()
        Using oFrm = Screen.Open(Of frmKSMSE010)()
            Screen.Key(oFrm, Keys.F3)
            ' F9 acts on the row that holds focus, so row 1 (code 12) must have focus first.
            Cell(oFrm, SyozokuCD, 1).Focus()
            Application.DoEvents()
            Screen.Key(oFrm, Keys.F9)
            Screen.Key(oFrm, Keys.F6)
            Assert.Equal("100:11:山田太郎,200:21:佐藤花子", Rows())
            ' After the delete the following row moves up, so data row 1 now holds code 21.
            Assert.Equal("21", Ary(oFrm)(TantoCD, 1).Val)
        End Using
    End Sub

    <Fact>
    Public Sub K6_F8_ClosesTheWindow()
        ' Using is not used here because F8 may dispose the form itself. The assertion accepts the
        ' form either disposed or hidden.
        Dim oFrm = Screen.Open(Of frmKSMSE010)()
        Screen.Key(oFrm, Keys.F8)
        Assert.True(oFrm.IsDisposed OrElse Not oFrm.Visible)
    End Sub
End Class
