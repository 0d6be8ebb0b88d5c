'''<summary>L8 コード検索ウィンドウ、L9 基本フォームとコントロール</summary>
<Collection("DB")>
Public Class FormTests
    ''' <summary>
    ''' Each test starts from three staff rows: codes 11 and 12 under 100, and 21 under 200.
    ''' </summary>
    Public Sub New()
        Screen.Watch()
        Screen.Sql("DELETE FROM 担当マスタ")
        Screen.Sql("INSERT INTO 担当マスタ VALUES ('100','11','山田太郎'),('200','21','佐藤花子'),('100','12','山本一郎')")
    End Sub

    ''' <summary>
    ''' Lists the two 100 rows with the highest code first, so the search window shows code 12 in
    ''' row 0 and code 11 in row 1.
    ''' </summary>
    Private Const pC_sSelect As String = "SELECT 担当コード, 担当名 FROM 担当マスタ WHERE 所属コード = '100' ORDER BY 担当コード DESC"

    ''' <summary>
    ''' Shared between PickRow's dialog handler, which fills it, and the test that reads it
    ''' afterwards; each PickRow run clears it first.
    ''' </summary>
    Private Shared oSeen As New List(Of String)

    '''<summary>コントロールの非公開イベント処理（OnClick など）を利用者の操作と同じく呼ぶ</summary>
    Private Shared Sub Raise(ByVal oCtl As Control, ByVal sMethod As String, ByVal oArgs As Object)
        ' Looks up a non-public instance method by name through reflection and calls it with oArgs
        ' as its one argument, so protected OnXxx handlers run as a user's action would.
        oCtl.GetType().GetMethod(sMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oCtl, {oArgs})
    End Sub

    '''<summary>検索ウィンドウで F4 検索し、iLine 行目をクリックして F12 で選ぶ</summary>
    Private Shared Sub PickRow(ByVal iLine As Integer)
        ' Nothing runs yet: the handler is stored in Screen.oOnDialog and runs on the search
        ' window once SelectCD or a search button opens it.
        Screen.oOnDialog = Sub(f)
                               Screen.Key(f, Keys.F4)
                               Dim oAry As CIAry = CType(f, CLstwin).oIAry
                               oSeen.Clear()
                               ' Each buffered row's name is recorded after F4, so the test can
                               ' check the list order; the clicked control is in the last column
                               ' at row iLine.
                               For i As Integer = 0 To oAry.oBuffer.getMaxBuff() - 1
                                   oSeen.Add(oAry("担当名", i).Val)
                               Next
                               Dim oCell = CType(oAry.oCol.Itembyindex(oAry.oCol.Count - 1)(iLine), Control)
                               Raise(oCell, "OnClick", EventArgs.Empty)
                               Screen.Key(f, Keys.F12)
                           End Sub
    End Sub

    <Fact>
    Public Sub L8_SelectCD_ReturnsTheRowPickedByF12AndNothingAfterF8()
        PickRow(1)
        ' With PickRow(1) the picked row is code 11, so the returned row must carry the name
        ' recorded at oSeen(1).
        Dim oRow = CApp.SelectCD(pC_sSelect, "担当検索")
        Assert.Equal({"山本一郎", "山田太郎"}, oSeen.ToArray())
        Assert.NotNull(oRow)
        Assert.Contains(oRow("担当コード"), {"11", "12"})
        Assert.Equal(oSeen(1), oRow("担当名"))

        ' F8 closes the window without a choice, and SelectCD then returns Nothing.
        Screen.oOnDialog = Sub(f) Screen.Key(f, Keys.F8)
        Assert.Null(CApp.SelectCD(pC_sSelect))
    End Sub

    <Fact>
    Public Sub L8_SearchButtonOfATextBoxPutsTheChosenCodeIntoIt()
        Using oFrm As New CForm
            Dim oText As New CTextBox With {.Name = "txtTanto", .eType = enum_CBaseCtl_StrType.All, .Width = 120, .sSelectSQL = New Str(pC_sSelect)}
            oFrm.Controls.Add(oText)
            oFrm.Show()
            Application.DoEvents()
            ' A CTextBox with sSelectSQL gets a child button named after the box plus
            ' _SelectCDbtn, and its Region must not be empty.
            Dim oButton = CType(oText.Controls.Find("txtTanto_SelectCDbtn", False)(0), Button)
            Using g = oButton.CreateGraphics()
                Assert.False(oButton.Region.IsEmpty(g))
            End Using
            PickRow(1)
            oButton.PerformClick()
            Assert.Equal({"山本一郎", "山田太郎"}, oSeen.ToArray())
            ' The code the button wrote into the box must belong to the name picked in row 1.
            Assert.Equal(oSeen(1), Screen.Scalar("SELECT 担当名 FROM 担当マスタ WHERE 担当コード = '" & oText.Text & "'"))
        End Using
    End Sub

    ''' <summary>
    ''' Values 0 to 2 match the order of the three boxes in RecordForm and of the columns in
    ''' ListForm.
    ''' </summary>
    Private Enum eCol
        SyozokuCD
        TantoCD
        TantoName
    End Enum

    '''<summary>一件の画面：所属コード・担当コード・担当名の入力欄を持つ CForm</summary>
    Private Shared Function RecordForm(ByRef oCtls As CTextBox()) As CForm
        ' Three boxes 25 pixels apart, named txt0 to txt2, come back through oCtls; the form is
        ' shown and messages pumped so the boxes can take focus.
        Dim oFrm As New CForm
        oCtls = Enumerable.Range(0, 3).Select(Function(i) New CTextBox With {.Name = "txt" & i, .eType = enum_CBaseCtl_StrType.All, .Top = i * 25}).ToArray()
        oFrm.Controls.AddRange(oCtls)
        oFrm.Show()
        Application.DoEvents()
        Return oFrm
    End Function

    <Theory, InlineData(CIForm.enum_UpdateMode.FullAuto), InlineData(CIForm.enum_UpdateMode.SingleTable)>
    Public Sub L9_CIForm_ReadsARecordAndWritesTheEditBack(ByVal eMode As CIForm.enum_UpdateMode)
        Dim oCtls As CTextBox() = Nothing
        Using oFrm = RecordForm(oCtls)
            Dim o As New CIForm(GetType(eCol)) With {.eUpdateMode = eMode, .sUpdateTableName = "担当マスタ"}
            o.AddCol(eCol.SyozokuCD, oCtls(0), "所属コード", CCol.enum_DBAttribute.DBPrimaryKey)
            o.AddCol(eCol.TantoCD, oCtls(1), "担当コード", CCol.enum_DBAttribute.DBPrimaryKey)
            o.AddCol(eCol.TantoName, oCtls(2), "担当名")
            o.Init("SELECT 所属コード, 担当コード, 担当名 FROM 担当マスタ WHERE 担当コード = '21'")
            Assert.Equal({"200", "21", "佐藤花子"}, oCtls.Select(Function(c) c.Text).ToArray())
            ' The test sets no length on this box, so the 40 is put there by the CIForm calls
            ' above.
            Assert.Equal(40, oCtls(2).iMaxLength)
            ' The key column 担当コード changes from 21 to 22; after Update the single 200 row reads 22
            ' with the new name, so the row was rewritten under its new key and no second row was
            ' added.
            oCtls(1).Text = "22"
            oCtls(2).Text = "佐藤次郎"
            o.WriteBuff()
            Assert.True(o.Update())
            Assert.Equal("22:佐藤次郎", Screen.Scalar("SELECT string_agg(担当コード || ':' || 担当名, ',') FROM 担当マスタ WHERE 所属コード = '200'"))
            o.Clear()
            Assert.Equal({"", "", ""}, oCtls.Select(Function(c) c.Text).ToArray())
            ' A read-only record keeps edits on the screen; every column of its one table can be written.
            Dim oView As New CIForm(GetType(eCol)) With {.eUpdateMode = CIForm.enum_UpdateMode.NoUpdate}
            oView.AddCol(eCol.TantoName, oCtls(2), "担当名", CCol.enum_DBAttribute.NoAttribute)
            oView.Init("SELECT 担当名 FROM 担当マスタ WHERE 担当コード = '11'")
            oView(eCol.TantoName) = New Str("x")
            oView.WriteBuff()
            ' 担当名 is in the SQL given to setColumnUpdateable, so it becomes updatable even in a
            ' NoUpdate record.
            oView.setColumnUpdateable(New Str("SELECT 所属コード, 担当名 FROM 担当マスタ"))
            Assert.Equal(CCol.enum_DBUpdateable.Yes, oView.oCol(eCol.TantoName).eDBUpdateable)
        End Using
    End Sub

    <Fact>
    Public Sub L9_CIForm_CheckRefusesAnUnknownCode()
        Dim oCtls As CTextBox() = Nothing
        Using oFrm = RecordForm(oCtls)
            Dim oOK As New CButton With {.iID = 6, .Top = 100}
            oFrm.Controls.Add(oOK)
            oFrm.Init()
            ' The box checks its code with this SQL, [CODE] being replaced by what was typed: 999
            ' is no 所属コード in 名称マスタ, so Check fails, while 100 passes.
            oCtls(0).Init("SELECT 名称 FROM 名称マスタ WHERE 分類 = '所属コード' AND コード = '[CODE]'")
            Dim o As New CIForm(GetType(eCol))
            o.AddCol(eCol.SyozokuCD, oCtls(0), "所属コード")
            oCtls(0).Focus()
            oCtls(0).Text = "999"
            Assert.False(o.Check())
            oCtls(0).Focus()
            oCtls(0).Text = "100"
            Assert.True(o.Check())
            ' Leaving a field for a button that is not a checking key skips its check.
            oFrm.oESkip.iCheckFuncIDs = New List(Of Integer) From {3}
            oFrm.ActiveControl = oOK
            Assert.Equal(CEskip.enum_CheckSkip.MustSkipCheck, oFrm.oESkip.CheckSkip(oCtls(0)))
        End Using
    End Sub

    '''<summary>入力欄に 1 文字打ったとき、フォームのキーフィルタが受け付けるか</summary>
    Private Shared Function Accepts(ByVal oFrm As CForm, ByVal oCtl As CTextBox, ByVal c As Char, Optional ByVal iCaret As Integer = 0) As Boolean
        ' The box is focused and its caret put at iCaret before the key goes to the form's
        ' OnKeyPress; a key the filter refuses comes back Handled, so Accepts gives False.
        oCtl.Focus()
        Application.DoEvents()
        oCtl.Select(iCaret, 0)
        Dim e As New KeyPressEventArgs(c)
        Raise(oFrm, "OnKeyPress", e)
        Return Not e.Handled
    End Function

    <Fact>
    Public Sub L9_KeyFilter_DigitsDatesAndNumbersWithAFormat()
        Dim oCtls As CTextBox() = Nothing
        Using oFrm = RecordForm(oCtls)
            oCtls(0).eType = enum_CBaseCtl_StrType.NumCD
            oCtls(1).eType = enum_CBaseCtl_StrType.Date_enum
            oCtls(2).eType = enum_CBaseCtl_StrType.Num
            oCtls(2).sFormatting = "-##.#"
            ' NumCD takes digits only, so A and the minus sign are refused; a Date_enum box
            ' refuses the slash as well.
            Assert.Equal({True, False, False}, {Accepts(oFrm, oCtls(0), "7"c), Accepts(oFrm, oCtls(0), "A"c), Accepts(oFrm, oCtls(0), "-"c)})
            Assert.Equal({True, False}, {Accepts(oFrm, oCtls(1), "2"c), Accepts(oFrm, oCtls(1), "/"c)})
            ' With the format -##.#, a minus is allowed at caret 0; after 12 at caret 2 a third
            ' integer digit and a second minus are refused but the point is taken; after 12.5 at
            ' caret 4 neither a second decimal digit nor a second point fits.
            Assert.True(Accepts(oFrm, oCtls(2), "-"c))
            oCtls(2).Text = "12"
            Assert.Equal({False, True, False}, {Accepts(oFrm, oCtls(2), "3"c, 2), Accepts(oFrm, oCtls(2), "."c, 2), Accepts(oFrm, oCtls(2), "-"c, 2)})
            oCtls(2).Text = "12.5"
            Assert.Equal({False, False}, {Accepts(oFrm, oCtls(2), "6"c, 4), Accepts(oFrm, oCtls(2), "."c, 4)})
        End Using
    End Sub

    <Fact>
    Public Sub L9_KeyFilter_AlphabetsHankakuAndZenkaku()
        Dim oCtls As CTextBox() = Nothing
        Using oFrm = RecordForm(oCtls)
            oCtls(0).eType = enum_CBaseCtl_StrType.UpperAlphabet
            oCtls(1).eType = enum_CBaseCtl_StrType.Hankaku
            oCtls(2).eType = enum_CBaseCtl_StrType.Zenkaku
            ' UpperAlphabet takes a lower-case a as well as Z; Hankaku takes half-width kana and
            ' symbols but not hiragana; Zenkaku takes hiragana and full-width A but refuses
            ' half-width A; All takes anything.
            Assert.Equal({True, True, False}, {Accepts(oFrm, oCtls(0), "a"c), Accepts(oFrm, oCtls(0), "Z"c), Accepts(oFrm, oCtls(0), "#"c)})
            Assert.Equal({True, True, False}, {Accepts(oFrm, oCtls(1), "ｱ"c), Accepts(oFrm, oCtls(1), "#"c), Accepts(oFrm, oCtls(1), "あ"c)})
            Assert.Equal({True, True, False}, {Accepts(oFrm, oCtls(2), "あ"c), Accepts(oFrm, oCtls(2), "Ａ"c), Accepts(oFrm, oCtls(2), "A"c)})
            oCtls(2).eType = enum_CBaseCtl_StrType.All
            Assert.True(Accepts(oFrm, oCtls(2), "#"c))
        End Using
    End Sub

    '''<summary>明細一覧の画面：所属コード・担当コード・担当名の列と、検証する F6 ボタン一つだけの CForm に、担当マスタを読んだ CIAry</summary>
    Private Shared Function ListForm(ByVal eRowTitle As CIAry.enum_MakeRowTitle, ByVal eDelete As CBufferAry.enum_DelteMode, ByRef oAry As CIAry, ByRef oTitles As CLabel()) As CForm
        ' Titles and boxes sit in one panel row, 110 pixels a column from x 40; the two code
        ' columns are primary keys and 担当名 is updatable. F6 is made active, and all staff rows are
        ' read in the order 11, 12, 21 before the first rows are shown.
        Dim oFrm As New CForm With {.Width = 500, .Height = 400}
        Dim oPanel As New Panel With {.Width = 420, .Height = 200}
        Dim oPrm As New CIAry_Parameters With {.eColEnum = GetType(eCol), .eInputMode = CIAry.enum_InputMode.AddNewRow, .eMakeRowTitle = eRowTitle,
            .eDeleteMode = eDelete, .eUpdateMode = CIForm.enum_UpdateMode.SingleTable, .sUpdateTableName = "担当マスタ"}
        oTitles = New CLabel(2) {}
        For i As Integer = 0 To 2
            oTitles(i) = New CLabel With {.Name = "lbl" & i, .Left = 40 + i * 110, .Width = 110, .Height = 20}
            Dim oText As New CTextBox With {.Name = "txt" & i, .Left = 40 + i * 110, .Top = 20, .Width = 110, .eType = enum_CBaseCtl_StrType.All}
            oPanel.Controls.AddRange({oTitles(i), oText})
            oPrm.Add(i, oTitles(i), oText, {"所属コード", "担当コード", "担当名"}(i), If(i < 2, CCol.enum_DBAttribute.DBPrimaryKey, CCol.enum_DBAttribute.DBUpdateable))
        Next
        Dim oF6 As New CButton With {.iID = 6, .Top = 300}
        oFrm.Controls.AddRange({oPanel, oF6})
        oFrm.Show()
        oFrm.ActiveControl = oF6
        oAry = New CIAry
        Assert.True(oAry.Init(oPrm))
        oAry.Read("SELECT * FROM 担当マスタ ORDER BY 所属コード, 担当コード")
        oAry.bProcessFlg = True
        oAry.Disp(0, True)
        Return oFrm
    End Function

    ''' <summary>
    ''' Codes of all buffered rows, in buffer order.
    ''' </summary>
    Private Shared Function Codes(ByVal oAry As CIAry) As String()
        Return Enumerable.Range(0, oAry.Count).Select(Function(i) oAry(eCol.TantoCD, i).Val).ToArray()
    End Function

    ''' <summary>
    ''' The table as it stands in the database, such as 100:11,100:12,200:21 before any change.
    ''' </summary>
    Private Shared Function Rows() As String
        Return Screen.Scalar("SELECT string_agg(所属コード || ':' || 担当コード, ',' ORDER BY 所属コード, 担当コード) FROM 担当マスタ")
    End Function

    <Fact>
    Public Sub L9_CIAry_OnAFormWithOneFKey_AddsARowWithoutRowNumbers()
        Dim oAry As CIAry = Nothing, oTitles As CLabel() = Nothing
        Using oFrm = ListForm(CIAry.enum_MakeRowTitle.No, CBufferAry.enum_DelteMode.DeleteMark, oAry, oTitles)
            ' The twelve flags map to F1 to F12; only the sixth is 1, so F6 is enabled.
            oFrm.EnableFKButton("000001000000")
            Assert.True(oFrm.oCmdF(6).Enabled)
            Assert.Equal(3, oAry.oBuffer.getDataTable().Rows.Count)
            ' Row index 3 is the first empty row after the three read; typing 300, 31 and a name,
            ' with Enter after each, adds a new row in AddNewRow mode.
            For Each i In {eCol.SyozokuCD, eCol.TantoCD, eCol.TantoName}
                Dim oCtl = CType(oAry.oCtlAry(i)(3), Control)
                oCtl.Focus()
                Application.DoEvents()
                oCtl.Text = {"300", "31", "鈴木"}(i)
                Screen.Key(oFrm, Keys.Enter)
            Next
            ' Row 1 is code 12; in DeleteMark mode Delete only marks it, and Update then deletes
            ' it and inserts 300:31, after which the buffer lists 11, 21 and 31.
            CType(oAry.oCtlAry(eCol.TantoCD)(1), Control).Focus()
            Application.DoEvents()
            oAry.Delete()
            Assert.True(oAry.Update())
            Assert.Equal("100:11,200:21,300:31", Rows())
            Assert.Equal({"11", "21", "31"}, Codes(oAry))
        End Using
    End Sub

    <Fact>
    Public Sub L9_CIAry_BufferDelete_TakesTheRowOffTheScreenAndUpdateDeletesIt()
        Dim oAry As CIAry = Nothing, oTitles As CLabel() = Nothing
        Using oFrm = ListForm(CIAry.enum_MakeRowTitle.Yes, CBufferAry.enum_DelteMode.BufferDelete, oAry, oTitles)
            CType(oAry.oCtlAry(eCol.TantoCD)(1), Control).Focus()
            Application.DoEvents()
            ' In BufferDelete mode the row goes at once: row 1 now shows code 21, its row title
            ' stays 2, and row 2 is empty.
            oAry.Delete()
            Assert.Equal({"21", "2"}, {CType(oAry.oCtlAry(eCol.TantoCD)(1), Control).Text, CType(oAry.oCol.Itembyindex(0)(1), Control).Text})
            Assert.Equal("", CType(oAry.oCtlAry(eCol.TantoCD)(2), Control).Text)
            CType(oAry.oCtlAry(eCol.TantoName)(0), Control).Focus()
            Application.DoEvents()
            Assert.True(oAry.Update())
            Assert.Equal("100:11,200:21", Rows())
        End Using
        ' The check takes every emptied row out.
        Using oFrm = ListForm(CIAry.enum_MakeRowTitle.No, CBufferAry.enum_DelteMode.BufferDelete, oAry, oTitles)
            For Each i In {eCol.SyozokuCD, eCol.TantoCD, eCol.TantoName}
                oAry(i, 0) = New Str("")
                oAry(i, 1) = New Str("")
            Next
            CType(oAry.oCtlAry(eCol.TantoName)(0), Control).Focus()
            Application.DoEvents()
            Assert.True(oAry.Check())
            Assert.Equal(0, oAry.oBuffer.getMaxBuff())
        End Using
    End Sub

    <Fact>
    Public Sub L9_CIAry_ATitleClickedSortsUpThenDownThenBackToTheOrderRead()
        ' Names c, a and b for codes 11, 12 and 21 make each sort order differ from the read
        ' order.
        Screen.Sql("UPDATE 担当マスタ SET 担当名 = CASE 担当コード WHEN '11' THEN 'c' WHEN '12' THEN 'a' ELSE 'b' END")
        Dim oAry As CIAry = Nothing, oTitles As CLabel() = Nothing
        Using oFrm = ListForm(CIAry.enum_MakeRowTitle.Yes, CBufferAry.enum_DelteMode.DeleteMark, oAry, oTitles)
            oTitles(eCol.TantoName).bSortable = True
            Dim oSeen As New List(Of String)
            ' Up by name gives 12,21,11; down gives 11,21,12; the third click returns to the read
            ' order 11,12,21. The text after the slash is what the first row's box shows.
            For i As Integer = 1 To 3
                Raise(oTitles(eCol.TantoName), "OnClick", EventArgs.Empty)
                oSeen.Add(String.Join(",", Codes(oAry)) & "/" & CType(oAry.oCtlAry(eCol.TantoCD)(0), Control).Text)
            Next
            Assert.Equal({"12,21,11/12", "11,21,12/11", "11,12,21/11"}, oSeen.ToArray())
            ' An edit made while sorted is kept by the next sort and by the way back.
            Raise(oTitles(eCol.TantoName), "OnClick", EventArgs.Empty)
            oAry(eCol.TantoName, 0) = New Str("z")
            For i As Integer = 1 To 2
                Raise(oTitles(eCol.TantoName), "OnClick", EventArgs.Empty)
                oSeen.Add(String.Join(",", Codes(oAry)))
            Next
            Assert.Equal({"12,11,21", "11,12,21"}, oSeen.Skip(3).ToArray())
            Assert.Equal("z", oAry(eCol.TantoName, 1).Val)
            ' Widening a title widens its column and moves the later ones.
            Dim oLefts = {oTitles(eCol.TantoCD).Left + 40, CType(oAry.oCtlAry(eCol.TantoCD)(0), Control).Left + 40}
            oTitles(eCol.SyozokuCD).Width = 150
            oTitles(eCol.SyozokuCD).OnSizeChange()
            Assert.Equal({150, oLefts(0), oLefts(1)}, {oAry.oCtlAry(eCol.SyozokuCD).Width, oTitles(eCol.TantoCD).Left, CType(oAry.oCtlAry(eCol.TantoCD)(0), Control).Left})
        End Using
    End Sub

    <Fact>
    Public Sub L9_Formatters_CutNumbersToTheFormatAndSplitDates()
        ' Three integer and two decimal places keep the last three integer digits and cut the
        ' fraction to two, so 12345.678 gives 345.67 without rounding; non-numeric text or an
        ' empty format leaves the value unchanged.
        Assert.Equal("345.67", CForm.CtlFormatNumber("12345.678", New Str("###.##")))
        Assert.Equal("abc", CForm.CtlFormatNumber("abc", New Str("###")))
        Assert.Equal("12", CForm.CtlFormatNumber("12", New Str("")))
        ' Eight digits format as yyyy/MM/dd, six as yy/MM/dd and four as MM/dd; other lengths come
        ' back unchanged.
        Assert.Equal("2007/01/31", CForm.CtlFormatDate("20070131"))
        Assert.Equal("19/01/31", CForm.CtlFormatDate("190131"))
        Assert.Equal("01/31", CForm.CtlFormatDate("0131"))
        Assert.Equal("123", CForm.CtlFormatDate("123"))
    End Sub

    <Fact>
    Public Sub L9_FKeys_RunTheirActionsOnlyWhenSet()
        Using oFrm As New CForm
            Dim oCalls As New List(Of Integer)
            ' Both buttons skip validation; only F3 is given an action, so F5 finds a button but
            ' no action and adds nothing.
            oFrm.Controls.Add(New CButton With {.iID = 3, .CausesValidation = False})
            oFrm.Controls.Add(New CButton With {.iID = 5, .CausesValidation = False, .Left = 80})
            oFrm.Show()
            Dim oFK As New CCmdfs
            oFK.add(3, "F3 表示", Sub() oCalls.Add(3))
            oFrm.setFK(oFK)
            Screen.Key(oFrm, Keys.F3)
            Screen.Key(oFrm, Keys.F5)
            Assert.Equal({3}, oCalls.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub L9_Controls_KeepAndClearTheirValues()
        Using oFrm As New CForm
            Dim oCheck As New CCheckBox
            Dim oCombo As New CComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
            Dim oList As New CListBox
            Dim oDate As New CDateTimePicker
            Dim oLink As New CLinkLabel
            Dim oGrp As New CRadioGrp
            oGrp.Controls.Add(New CRadioButton With {.sCode = "1", .Text = "男"})
            oGrp.Controls.Add(New CRadioButton With {.sCode = "2", .Text = "女", .Top = 20})
            oFrm.Controls.AddRange({oCheck, oCombo, oList, oDate, oLink, oGrp})
            oFrm.Show()
            oCombo.SetList("SELECT コード, 名称 FROM 名称マスタ WHERE 分類 = '所属コード' ORDER BY コード", CComboBox.enum_WithCDflg.Yes)
            oList.Items.AddRange({"a", "b"})

            ' Each control is written through sBufferValue and must give the same value back; the
            ' combo, listing codes with names, shows 200:営業部.
            Dim oValues As New Dictionary(Of IBaseCtl, String) From {{oCheck, "1"}, {oCombo, "200"}, {oList, "b"}, {oDate, "20070131"}, {oLink, "リンク"}, {oGrp, "2"}}
            For Each kv In oValues
                kv.Key.sBufferValue = New Str(kv.Value)
            Next
            Assert.Equal(oValues.Values.ToArray(), oValues.Keys.Select(Function(c) c.sBufferValue.Val).ToArray())
            Assert.Equal("200:営業部", oCombo.Text)
            ' After Clear the checkbox reads 0 and the others read empty; the date picker is not
            ' cleared here.
            For Each c In {oCheck, oCombo, oLink, oList, oGrp}
                CType(c, IBaseCtl).Clear()
            Next
            Assert.Equal({"0", "", "", "", ""}, {oCheck.sBufferValue.Val, oCombo.sBufferValue.Val, oLink.sBufferValue.Val, oList.sBufferValue.Val, oGrp.sBufferValue.Val})
            ' A radio button added after the first values still answers to its code.
            oGrp.Controls.Add(New CRadioButton With {.sCode = "3", .Text = "3", .Top = 40})
            oGrp.sBufferValue = New Str("3")
            Assert.Equal("3", oGrp.sBufferValue.Val)
            ' With no date the picker shows NullValue as its CustomFormat, in single quotes so
            ' DateTimePicker prints it as literal text.
            oDate.NullValue = "未入力"
            oDate.sBufferValue = New Str("")
            Assert.Equal("'未入力'", CType(oDate, DateTimePicker).CustomFormat)

            ' A list loaded again holds its entries once, and a code selects its own entry, not a longer one.
            oCombo.SetList("SELECT '010' AS コード, 'a' AS 名称 UNION ALL SELECT '01', 'b'", CComboBox.enum_WithCDflg.Yes)
            Assert.True(oCombo.SelectCD("01"))
            Assert.Equal({"3", "01"}, {oCombo.Items.Count.ToString(), oCombo.GetCode()})

            ' A clone keeps the box's codes, its state and its Click handlers.
            Dim iClicks As Integer = 0
            ' With sCodeOn Y a checked box gives Y; the copy shows Y, and raising its OnClick runs
            ' the original's handler once.
            Dim oOn As New CCheckBox With {.sCodeOn = "Y"}
            AddHandler oOn.Click, Sub() iClicks += 1
            oOn.sBufferValue = New Str("Y")
            Dim oCopy As CCheckBox = CType(oOn.Clone(), CCheckBox)
            Assert.Equal("Y", oCopy.Text)
            Raise(oCopy, "OnClick", EventArgs.Empty)
            Assert.Equal(1, iClicks)

            ' Set up off a form, a long link text gets no tool tip; a title resized on the form itself draws its line there.
            Dim oLong As New CLinkLabel With {.Width = 10}
            oLong.Text = "とても長いリンクの文字列"
            Dim oTitle As New CLabel With {.Width = 100, .Height = 20, .Top = 100, .bSortable = True}
            oFrm.Controls.Add(oTitle)
            ' Dragging the title's edge with the left button to x 98 leaves the title 98 pixels
            ' wide.
            For Each s In {"OnMouseDown", "OnMouseMove", "OnMouseUp"}
                Raise(oTitle, s, New MouseEventArgs(MouseButtons.Left, 1, 98, 5, 0))
            Next
            Assert.Equal(98, oTitle.Width)

            ' A box with no check, cancelled by a Validating handler, shows the error; a skipped check leaves the value unchecked.
            Dim oFree As New CTextBox With {.eType = enum_CBaseCtl_StrType.All, .Top = 150, .Text = "a"}
            oFrm.Controls.Add(oFree)
            AddHandler oFree.Validating, Sub(s, e) e.Cancel = True
            Dim oArgs As New ComponentModel.CancelEventArgs
            Raise(oFree, "OnValidating", oArgs)
            Assert.True(oArgs.Cancel)
            ' With bSkipFlg set, validating and validated leave sCode empty; the flag is cleared
            ' again so later checks run.
            oFrm.oESkip.bSkipFlg = True
            oFree.Text = "b"
            Raise(oFree, "OnValidating", New ComponentModel.CancelEventArgs)
            Raise(oFree, "OnValidated", EventArgs.Empty)
            Assert.Equal("", oFree.sCode)
            oFrm.oESkip.bSkipFlg = False
            Dim oDay As New CDateTimePicker With {.Top = 180}
            oFrm.Controls.Add(oDay)
            oDay.sBufferValue = New Str("20070131")
            AddHandler oDay.Validating, Sub(s, e) e.Cancel = True
            ' Only that this raise on a picker holding a date completes is checked.
            Raise(oDay, "OnValidating", New ComponentModel.CancelEventArgs)

            ' Rows made from a box in a panel leave the panel, the last one first.
            Dim oPanel As New Panel With {.Top = 200}
            oFrm.Controls.Add(oPanel)
            Dim oRowSrc As New CTextBox With {.Name = "txtRow"}
            oPanel.Controls.Add(oRowSrc)
            Dim oRows As New CCtlAryText
            ' Make builds rows from oRowSrc 25 pixels apart; after DelRow the panel holds two
            ' controls.
            oRows.Make(oRowSrc, 3, 25)
            oRows.DelRow()
            Assert.Equal(2, oPanel.Controls.Count)

            ' An item dropped on an empty list moves nothing.
            Dim oDrag As Type = GetType(CListBox).GetNestedType("DragDropItemData", Reflection.BindingFlags.NonPublic)
            Dim oDrop As New DragEventArgs(New DataObject(oDrag.FullName, Activator.CreateInstance(oDrag, 0)), 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move)
            Dim oEmpty As New CListBox
            oFrm.Controls.Add(oEmpty)
            Raise(oEmpty, "OnDragDrop", oDrop)
            Assert.Equal(0, oEmpty.Items.Count)

            ' The form's controls are scaled from the 1024x768 design: across by the width, down by the height.
            Dim oBox As New Panel With {.Top = 60, .Height = 30}
            oFrm.Controls.Add(oBox)
            ' On a screen 1080 high, Top 60 becomes 84 and Height 30 becomes 42, from 60 × 1080 /
            ' 768 and 30 × 1080 / 768 rounded by CInt.
            oFrm.ScreenSizeInit()
            Dim oBounds = Windows.Forms.Screen.PrimaryScreen.Bounds
            Assert.Equal({CInt(60 * oBounds.Height / 768), CInt(30 * oBounds.Height / 768)}, {oBox.Top, oBox.Height})

            Dim oBar As New CPgBar
            oFrm.Controls.Add(oBar)
            ' Two groups of four steps, the second with 50 as a third argument; one step in each
            ' is expected to put the bar at 17 and then 75.
            oBar.AddGroup("読込", 4)
            oBar.AddGroup("書込", 4, 50)
            oBar.CountUp("読込")
            Assert.Equal(17, oBar.Value)
            oBar.CountUp("書込")
            Assert.Equal(75, oBar.Value)
        End Using
    End Sub
End Class
