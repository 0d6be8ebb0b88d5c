''' <summary>
''' Maintains the 担当マスタ table through a single screen. Load registers the eBody columns with their
''' controls and key attributes in oAryParam, initialises oAry from it, fills three header filter
''' combos and binds F3, F6, F8 and F9 to handlers. F3 builds a SELECT from whichever combos hold a
''' value, reads the rows into oAry and displays them. F6 validates with oAry.Check, writes with
''' oAry.Update and then repeats F3 so the list shows the saved data. F9 deletes a row through oAry,
''' and F8 closes the form.
''' </summary>
Public Class frmKSMSE010

    Inherits GalriVik.CForm

    ''' <summary>
    ''' Row buffer shared by every function-key handler; it exists from construction, and Load
    ''' configures it through Init.
    ''' </summary>
    Private WithEvents oAry As New GalriVik.CIAry

    ''' <summary>
    ''' Values identify the columns handed to oAry via eColEnum; only the first four are bound to
    ''' controls by add in Load, while the insert and update audit members receive no add call here.
    ''' </summary>
    Private Enum eBody
        SyozokuCD
        SyozokuName
        TantoCD
        TantoName
        insYMD
        insUser
        updYMD
        updUser
        updPC
    End Enum
    '''============================================================================================
    ''' <summary>
    ''' フォームロード時処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmKSMSE010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'フォームサイズを画面中心にセット
        Call ScreenMoveCenter()
        '--------------------------------
        '入力チェック属性設定
        '--------------------------------
        Dim sCSQL As GalriVik.CSql

        '--------------------------------
        '配列インスタンス設定処理
        '--------------------------------
        Dim oAryParam As New GalriVik.CIAry_Parameters

        With oAryParam
            .eColEnum = GetType(eBody)
            .eDeleteMode = GalriVik.CBufferAry.enum_DelteMode.DeleteMark

            .eInputMode = GalriVik.CIAry.enum_InputMode.AddNewRow
            ' Updates are confined to the one table named on the next line, so columns from joined
            ' tables are not written back.
            .eUpdateMode = GalriVik.CBufferAry.enum_UpdateMode.SingleTable
            .sUpdateTableName = "担当マスタ"

            ' SyozokuCD and TantoCD are both DBPrimaryKey, so a row is identified by the pair;
            ' SyozokuName uses NoAttribute because it is the 所属名 alias joined from 名称マスタ in
            ' FK_disp, not a column of 担当マスタ.
            .add(eBody.SyozokuCD, lblSyozokuCDTitle, txtSyozokuCD, "所属コード", GalriVik.CCol.enum_DBAttribute.DBPrimaryKey)
            .add(eBody.SyozokuName, lblSyozokuNameTitle, lblSyozokuName, "所属名", GalriVik.CCol.enum_DBAttribute.NoAttribute)

            .add(eBody.TantoCD, lblTantoCDTitle, txtTantoCD, "担当コード", GalriVik.CCol.enum_DBAttribute.DBPrimaryKey)
            .add(eBody.TantoName, lblTantoNameTitle, txtTantoName, "担当名", GalriVik.CCol.enum_DBAttribute.DBUpdateable)

        End With

        '入力チェック属性設定(明細)
        sCSQL = New GalriVik.CSql
        ' The [CODE] token stays literal here; txtSyozokuCD receives the whole query through Init,
        ' and oNameCtl links it to the label where the name is shown.
        sCSQL.Add("SELECT 名称 FROM 名称マスタ WHERE 分類 = '所属コード' AND コード = '[CODE]'")
        txtSyozokuCD.Init(sCSQL)
        txtSyozokuCD.oNameCtl = lblSyozokuName


        '--------------------------------
        '配列初期設定処理
        '--------------------------------
        oAry.Init(oAryParam)
        '--------------------------------
        'ヘッダー項目セット
        '--------------------------------
        Header_set()

        '--------------------------------
        'FK項目セット
        '--------------------------------
        Dim oFKParam As New GalriVik.CCmdfs
        ' Each number is the function key that runs the handler, and the text is its caption;
        ' FK_update also calls FK_disp directly.
        oFKParam.add(3, "F3 表示", AddressOf FK_disp)
        oFKParam.add(6, "F6 更新", AddressOf FK_update)

        oFKParam.add(8, "F8 終了", AddressOf FK_end)
        oFKParam.add(9, "F9 行削除", AddressOf FK_linedelete)

        setFK(oFKParam)

    End Sub

    '''=========================================================================
    '''<summary>ヘッダーセット処理</summary>
    '''<remarks></remarks>
    '''=========================================================================
    Private Sub Header_set()
        '-------------------------------------------------------
        '所属コード
        '-------------------------------------------------------
        Dim sCsql As New GalriVik.CSql

        sCsql.Clear()

        ' Grouping on both columns removes duplicate code/name pairs; this combo alone uses
        ' enum_WithCDflg.Yes, while the other two use No.
        sCsql.Add("SELECT コード ,名称 FROM 名称マスタ WHERE 分類 = '所属コード' GROUP BY コード,名称 ORDER BY コード,名称")
        cmbHSyozokuCD.SetList(sCsql, GalriVik.CComboBox.enum_WithCDflg.Yes)
        '-------------------------------------------------------
        '担当コード
        '-------------------------------------------------------
        sCsql.Clear()
        ' The same column is aliased as both コード and 名称 so SetList gets the two-column shape it
        ' receives for the 所属コード list.
        sCsql.Add("SELECT 担当コード AS コード ,担当コード AS 名称 FROM 担当マスタ GROUP BY 担当コード ORDER BY 担当コード")
        cmbHTantoCD.SetList(sCsql, GalriVik.CComboBox.enum_WithCDflg.No)
        '-------------------------------------------------------
        '担当名
        '-------------------------------------------------------
        sCsql.Clear()
        sCsql.Add("SELECT 担当名 AS コード ,担当名 AS 名称 FROM 担当マスタ GROUP BY 担当名 ORDER BY 担当名")
        cmbHTantoName.SetList(sCsql, GalriVik.CComboBox.enum_WithCDflg.No)

    End Sub
    '''=========================================================================
    '''<summary>ボディー部行削除処理</summary>
    ''' <remarks></remarks>
    '''=========================================================================
    Private Sub FK_linedelete()
        oAry.Delete()
    End Sub

    '''=========================================================================
    '''<summary>表示処理</summary>
    '''<remarks></remarks>
    '''=========================================================================
    Private Sub FK_disp()

        Dim sSQL As New GalriVik.CSql


        ' The LEFT JOIN keeps staff rows whose 所属コード has no match in 名称マスタ, leaving 所属名 null;
        ' WHERE 1 = 1 lets every optional filter below begin with AND.
        sSQL.Add("SELECT T.*,M.名称 AS 所属名 FROM 担当マスタ T LEFT JOIN 名称マスタ M ON M.分類 = '所属コード' AND M.コード = T.所属コード")
        sSQL.Add("WHERE 1 = 1")

        '-----------------------------------------------------------------
        'コンボボックス(所属コード)で抽出条件がセットされているとき
        '-----------------------------------------------------------------
        If cmbHSyozokuCD.IsSP = False Then
            ' A filter is added only when IsSP is False, so when all three combos return True
            ' every row of 担当マスタ is read.
            sSQL.Add("AND 所属コード = " & cmbHSyozokuCD.getDBStr)
        End If
        '-----------------------------------------------------------------
        'コンボボックス(担当コード)で抽出条件がセットされているとき
        '-----------------------------------------------------------------
        If cmbHTantoCD.IsSP = False Then
            sSQL.Add("AND 担当コード = " & cmbHTantoCD.getDBStr)
        End If
        '-----------------------------------------------------------------
        'コンボボックス(担当名)で抽出条件がセットされているとき
        '-----------------------------------------------------------------
        If cmbHTantoName.IsSP = False Then
            ' Unlike the two code filters, the name filter uses LIKE, with "%" passed to getDBStr,
            ' so it is a pattern match rather than equality.
            sSQL.Add("AND 担当名 LIKE " & cmbHTantoName.getDBStr("", "%"))
        End If

        '--------------
        'ORDER BY項目
        '--------------
        sSQL.Add("ORDER BY 所属コード,担当コード")

        '--------------
        '内部SELECT実行
        '--------------
        oAry.read(sSQL)
        oAry.bProcessFlg = True

        '--------------
        'AryからListBoxに転送。
        '--------------
        oAry.Disp(0, True)

    End Sub

    '''=========================================================================
    '''<summary>終了処理</summary>
    '''<remarks></remarks>
    '''=========================================================================
    Private Sub FK_end()
        Me.Close()
    End Sub

    '''=========================================================================
    '''<summary>登録</summary>
    '''<remarks></remarks>
    '''=========================================================================
    Private Sub FK_update()


        '入力チェック
        If oAry.Check() = False Then
            ' A failed check leaves before Update, so nothing is written, no message appears and
            ' the list is not refreshed.
            Exit Sub
        End If

        '登録処理
        oAry.Update()

        '成功通知
        ' Header_set runs only at load, so codes or names added by this update do not appear in
        ' the filter lists until the form is reopened.
        GalriVik.CMsg.Info("更新しました。")

        '再表示
        FK_disp()

    End Sub

End Class
