''' <summary>
''' Shows a modal lookup list that builds its columns and search fields from a CLstWin_Parameter,
''' runs a query and lets the user pick one row. Init lays out one title label and one body label
''' per entry in oLstWinCol, hands them to p_oIAry as a read-only grid, then adds one panel per
''' search item and calls ShowDialog. While the dialog is open, Body_Disp builds the SQL and fills
''' the grid: on load when bAutoSearch is set, and on F4. F12 or a double click runs FuncKeyExec,
''' which copies the current row into oSelectedItem and sets bSelect. Because ShowDialog blocks, the
''' caller reads bSelect and oSelectedItem after Init returns.
''' </summary>
Public Class CLstwin
    ' ***************************************************************************************
    '　機能一覧
    ' 　　１．検索条件フィールドセット
    '     ２．ユーザー検索
    '     ３．選択処理
    '     ４．戻り処理
    ' 　　５．名称選択
    ' ***************************************************************************************

#Region "定数宣言"
    Private Const pC_iHankakuWidth As Integer = 10
    Private Const pC_iZenkakuWidth As Integer = 22
#End Region

#Region "変数定義"
    ''' <summary>
    ''' FuncKeyExec fills this with one entry per column, keyed by column name, and adds to it
    ''' rather than clearing it first.
    ''' </summary>
    Private p_oSelectedItem As New CDic(Of String, String)
    Private p_oPrm As CLstWin_Parameter
#End Region

    ''' <summary>
    ''' WithEvents lets the evt_DoubleClick, evt_GotLine and evt_LeaveLine handlers below receive
    ''' this grid's events; assigning a new object through oIAry moves those handlers to it.
    ''' </summary>
    Private WithEvents p_oIAry As New CIAry
    ''' <summary>
    ''' Set to True only by FuncKeyExec once a row has been copied, so it stays False when the
    ''' window is closed with F8 or when the result is empty.
    ''' </summary>
    Public bSelect As Boolean = False

    Public Property oSelectedItem() As CDic(Of String, String)
        Get
            Return p_oSelectedItem
        End Get
        Set(ByVal value As CDic(Of String, String))
            p_oSelectedItem = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes through oPrm, so oPrm must be assigned before this is used. Init overwrites
    ''' the value from the search-item count.
    ''' </summary>
    Public Property bAutoSearch() As Boolean
        Get
            Return oPrm.bAutoSearch
        End Get
        Set(ByVal value As Boolean)
            oPrm.bAutoSearch = value
        End Set
    End Property
    Public Property bNecessarySearch() As Boolean
        Get
            Return oPrm.bNecessarySearch
        End Get
        Set(ByVal value As Boolean)
            oPrm.bNecessarySearch = value
        End Set
    End Property

    ''' <summary>
    ''' パラメータ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property oPrm() As CLstWin_Parameter
        Get
            Return p_oPrm
        End Get
        Set(ByVal value As CLstWin_Parameter)
            p_oPrm = value
        End Set
    End Property

    ''' <summary>
    ''' インデックス配列クラス
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property oIAry() As CIAry
        Get
            Return p_oIAry
        End Get
        Set(ByVal value As CIAry)
            p_oIAry = value
        End Set
    End Property
    ''' <summary>
    ''' Shortcut to the grid's row buffer; it is re-read on each access, so it follows any
    ''' replacement of oIAry.
    ''' </summary>
    Private ReadOnly Property oBuffer() As CBufferAry
        Get
            Return oIAry.oBuffer
        End Get
    End Property

#Region "プロパティー"
    ''' <summary>
    ''' 選択されている時にTrueを返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsSelected() As Boolean
        Get

            ' The result depends only on getLLine_ScnCurLine; any value of 1 or more counts as a
            ' selection.
            If oIAry.getLLine_ScnCurLine > 0 Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property
#End Region

    ''' <summary>
    ''' Init must be called only once per form: each call adds more labels to Panel and more panels
    ''' to frSearch. Because it ends in ShowDialog, it returns only after the window has been
    ''' closed.
    ''' </summary>
    Public Sub Init(ByVal oPrm As CLstWin_Parameter)

        ' The numbers 4, 8 and 12 registered here are the iIndex values matched in
        ' CmnLstWin_evt_CForm_FunckeyClick, so changing one means changing both.
        oCmdF.AddCtl(cmdF04, 4)
        oCmdF.AddCtl(cmdF08, 8)
        oCmdF.AddCtl(cmdF12, 12)

        'パラメータセット
        Me.oPrm = oPrm
        ' The argument shadows the oPrm property, so the property is set through Me first and the
        ' rest of the method uses both names for the same object.
        Me.Text = oPrm.sTitle

        'ヘッダー作成
        Const piHeaderHeight As Integer = 30
        Dim oICtlPrms As New CIAry_Parameters
        '-----------------------------------------------------------------------------
        'ヘッダー部のコントロール作成
        '-----------------------------------------------------------------------------
        Dim iPos As Integer = piHeaderHeight '表示開始位置
        ' iPos starts at piHeaderHeight and is used as a horizontal offset. Columns are placed
        ' left to right, each starting where the previous title ended.
        For iCols As Integer = 0 To Me.oPrm.oLstWinCol.Count - 1


            Dim WidthHead As Integer
            ' A column's width is the rendered width of iDispLength repeated characters:
            ' full-width "あ" when eZenkaku is Yes, otherwise "A". For example, iDispLength 5 with
            ' Zenkaku measures "あああああ" in the form's Font.
            If Me.oPrm.oLstWinCol(iCols).eZenkaku = IDBCol.enum_Zenkaku.Yes Then
                WidthHead = System.Windows.Forms.TextRenderer. _
                                    MeasureText(Str.StringsMake("あ", Me.oPrm.oLstWinCol(iCols).iDispLength), Font).Width
            Else
                WidthHead = System.Windows.Forms.TextRenderer. _
                                    MeasureText(Str.StringsMake("A", Me.oPrm.oLstWinCol(iCols).iDispLength), Font).Width
            End If

            'ラベル作成
            'ヘッダー作成
            Dim oTitleLabel As New CLabel

            With oTitleLabel
                .Text = Me.oPrm.oLstWinCol(iCols).ColumnName
                .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
                .BackColor = System.Drawing.SystemColors.Control
                .ForeColor = System.Drawing.SystemColors.ControlText
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Name = "lbl" & Me.oPrm.oLstWinCol(iCols).ColumnName
                .Enabled = True
            End With

            Dim WidthTitle2 As Integer = System.Windows.Forms.TextRenderer. _
                                            MeasureText(oTitleLabel.Text, Font).Width

            ' The title wins when it is wider than the measured data width, so a column is never
            ' narrower than its heading.
            If WidthTitle2 > WidthHead Then WidthHead = WidthTitle2

            oTitleLabel.Width = WidthHead
            Panel.Controls.Add(oTitleLabel)

            oTitleLabel.Left = iPos
            oTitleLabel.Top = 0


            'コントロール作成
            Dim oLabel As New CLabel
            With oLabel
                .Text = ""
                .BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
                .BackColor = System.Drawing.SystemColors.Window
                .ForeColor = System.Drawing.SystemColors.ControlText
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Name = "txt" & Me.oPrm.oLstWinCol(iCols).ColumnName
                .Enabled = True
            End With

            oLabel.Width = WidthHead
            Panel.Controls.Add(oLabel)

            oLabel.Left = iPos
            ' The body label gets the same width and Left as its title and sits directly under it,
            ' so headings and values line up.
            oLabel.Top = oTitleLabel.Height


            Dim oICtlPrm As New CIAry_ColCtlParm
            With oICtlPrm
                .sColName = Me.oPrm.oLstWinCol(iCols).ColumnName
                .oTitleLabel = oTitleLabel
                .sDBColName = Me.oPrm.oLstWinCol(iCols).ColumnName
                .oBodyCtl = oLabel
            End With

            ' The column name serves as both the grid key and the database column name, which is
            ' why FuncKeyExec can read values back with ColumnName.
            oICtlPrms.oCtls.Add(oICtlPrm)


            'サイズ、位置系処理
            iPos += oTitleLabel.Width
        Next iCols

        ' With ReadOnly_enum and NoUpdate, the grid only displays rows and never writes back.
        oICtlPrms.eColEnum = Nothing
        oICtlPrms.eInputMode = CIAry.enum_InputMode.ReadOnly_enum
        oICtlPrms.eUpdateMode = CIForm.enum_UpdateMode.NoUpdate
        oICtlPrms.bUseTitleLableSizeChange = False
        oIAry.Init(oICtlPrms)

        '-----------------------------------------------------------------------------
        '画面初期処理
        '-----------------------------------------------------------------------------
        '検索条件初期処理
        Dim bFirstControl As Boolean = True

        ' A parameter set without search items is given an empty collection here, so Body_Disp can
        ' loop over Items without a null check.
        If IsNothing(oPrm.oSearchItems) = True Then
            oPrm.oSearchItems = New CSearchItems
        End If
        For Each oSearchItem As CSearchItem In oPrm.oSearchItems.Items

            Dim tp As New TableLayoutPanel
            tp.Margin = New Padding(1)
            tp.RowCount = 1
            tp.ColumnCount = 2
            tp.Height = 20
            ' Each search panel takes about half of frSearch's width, so two fit side by side when
            ' frSearch arranges its children in flow order. The first column is exactly as wide as
            ' the measured title text, and the control fills the rest.
            tp.Width = CInt((frSearch.Width - 5) / 2)
            tp.ColumnStyles.Add(New ColumnStyle(System.Windows.Forms.SizeType.Absolute, _
                                                TextRenderer.MeasureText(oSearchItem.sTitle, Font).Width))

            Dim lblTitle As New CLabel
            lblTitle.Text = oSearchItem.sTitle
            lblTitle.TextAlign = ContentAlignment.MiddleCenter
            lblTitle.BorderStyle = BorderStyle.Fixed3D
            lblTitle.AutoSize = False
            lblTitle.Padding = New Padding(0)
            lblTitle.Margin = New Padding(0)

            With CType(oSearchItem.oCtl, Control)
                .Margin = New Padding(0)
            End With
            tp.Controls.Add(lblTitle, 0, 0)
            tp.Controls.Add(oSearchItem.oCtl, 1, 0)
            CType(oSearchItem.oCtl, Control).Dock = DockStyle.Fill
            Me.frSearch.Controls.Add(tp) '　コントロールの位置計算など
            bFirstControl = False

        Next

        ' Any caller-supplied bAutoSearch is replaced: the search runs automatically on load only
        ' when no search items exist, and otherwise waits for F4.
        Me.oPrm.bAutoSearch = bFirstControl
        '-----------------------------------------------------------------------------
        '画面表示
        '-----------------------------------------------------------------------------
        ShowDialog()

    End Sub

#Region "  内部処理 Player（使う場合） "
    '内部処理 Player（使う場合）
    '  名称検索（F4）
    Private Sub FuncKeySelect()
        Body_Disp()
    End Sub
    ''' <summary>
    ''' A grid with no current line gives a warning and leaves the window open. An empty buffer
    ''' returns silently without setting bSelect or closing.
    ''' </summary>
    Private Sub FuncKeyExec()
        '選択行の取得
        If oIAry.getScnLine_ScnCurLine() = -1 Then
            Dim sMSG As String = "行を選択してください"
            GalriVik.CMsg.Warning(sMSG)
            Exit Sub
        End If
        If oIAry.oBuffer.getMaxBuff = 0 Then
            '選択処理しないで戻る場合
            Exit Sub
        End If

        '選択処理をする場合
        bSelect = True

        Dim iColPos As Integer
        '有効なバッファー数分ループ
        For iColPos = 0 To oPrm.oLstWinCol.Count - 1
            Dim sColName As String = oPrm.oLstWinCol(iColPos).ColumnName '現在のカラム名取得
            ' Index -1 reads the value of the current row in the named column; every column in
            ' oLstWinCol is copied, in list order.
            Dim sBuffer As String = CType(oIAry(sColName, -1), String) '現在のカラムの値の取得

            '取得した情報をセットしていく
            oSelectedItem.Add(sColName, sBuffer)
        Next iColPos

        ' Closing ends ShowDialog, which hands control back to the code after Init in the caller.
        Me.Close()
    End Sub

#End Region

#Region "Body_Disp データを抽出"

    ''' <summary>
    ''' The SQL is sSelectFrom, then either the caller's sWhere or " WHERE 1 = 1 [WHERE]", then
    ''' sOrder. The [WHERE] marker is replaced by the search conditions, so a caller-supplied sWhere
    ''' without [WHERE] ignores all search fields.
    ''' </summary>
    Private Sub Body_Disp()
        Const csSQL_WHERE As String = "[WHERE]"

        ' Clearing first means a search that returns nothing leaves the grid empty rather than
        ' showing the previous results.
        oIAry.Clear()

        '追加の検索条件生成
        Dim sWhere As New Str
        For Each oSearchItem As CSearchItem In oPrm.oSearchItems.Items
            If oSearchItem.oCtl.sBufferValue.IsSP = False Then
                ' Each non-blank control substitutes its value into its sWhere template, with
                ' single quotes doubled. For example, the template "name LIKE '%[VALUE]%'" and the
                ' value ab'c give "AND name LIKE '%ab''c%'".
                Dim sCon As Str = oSearchItem.sWhere.Replace("[VALUE]", CStr(oSearchItem.oCtl.sBufferValue).Replace("'", "''"))
                sWhere.Add("AND " & sCon)
            End If
        Next

        'SQL分生成
        Dim oSql As New CSql(oPrm.sSelectFrom)
        ' "1 = 1" lets every generated condition start with AND, even when it is the first one.
        If (Str.IsSP(oPrm.sWhere)) Then
            oSql.Add(" WHERE 1 = 1 [WHERE]")
        Else
            oSql.Add(oPrm.sWhere)
        End If

        oSql.Val = oSql.Replace(csSQL_WHERE, sWhere).Val
        oSql.Add(oPrm.sOrder)
        'SQLを配列にセット
        oSql.Val = Str.TrimCRLF(oSql)
        ' Line breaks are trimmed from the assembled text before it is handed to the grid for
        ' reading.
        oIAry.Read(oSql)

        '処理実行
        oIAry.Process(True)
        ' Display starts from the first row.
        oIAry.Disp(0, True)
    End Sub
#End Region

#Region "  CForm Event "
    ''' <summary>
    ''' F4 searches, F8 closes without a selection, and F12 selects; other indexes do nothing.
    ''' </summary>
    Private Sub CmnLstWin_evt_CForm_FunckeyClick(ByVal sender As GalriVik.CForm, ByVal iIndex As Integer) Handles Me.evt_FunckeyClick
        '----------------------------------------------------
        '処理選択
        '----------------------------------------------------
        Select Case iIndex
            Case 4
                FuncKeySelect()
            Case 8
                Me.Close()
            Case 12
                FuncKeyExec()
        End Select
    End Sub
#End Region

#Region "  フォームイベント設定 "
    Private Sub frmLstWin_Load(ByVal sender As System.Object, _
                          ByVal e As System.EventArgs) Handles MyBase.Load
        '--------------------
        '検索を自動で行うならば
        '--------------------
        If Me.oPrm.bAutoSearch = True Then
            ' Load fires inside ShowDialog, after Init has stored oPrm and built the search
            ' panels, so the parameters are complete here.
            Body_Disp()
        End If
    End Sub

    Private Sub frmLstWin_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '--------------------------------
        ' 上下で一行上、下に移動
        '--------------------------------
        Select Case eventArgs.KeyCode

            ' Up and Down pass -1 and 1 to MovePage, which steps the grid back or forward.
            Case System.Windows.Forms.Keys.Up '上ボタン押下
                oIAry.MovePage(-1)

            Case System.Windows.Forms.Keys.Down '下ボタン押下
                oIAry.MovePage(1)

        End Select
    End Sub

#End Region

#Region "  クラス変数(IAry)イベント設定 "
    '-----------------------------
    'ダブルクリックは選択として
    '-----------------------------
    Private Sub p_oIAry_evt_IAry_DoubleClick(ByVal sender As CIAry, ByVal iSLine As Integer) Handles p_oIAry.evt_DoubleClick
        ' A double click on any row behaves like F12, including the check for a current line.
        FuncKeyExec()
    End Sub

    '------------------------------------------
    '行移動後の処理
    '   行移動後の色変更、未入力チェック（色変更）等の行単位の処理を行います。
    '------------------------------------------
    Private Sub p_oIAry_evt_IAry_GotLine(ByVal sender As GalriVik.CIAry, ByVal iLine As Integer) Handles p_oIAry.evt_GotLine
        ' The cast to CCtlAryLabel relies on Init having registered only CLabel body controls. The
        ' current row is highlighted with window-colored text on DeepSkyBlue.
        For Each oCtlAryClm As CCtlAry In oIAry.oCol
            Dim oCtlAry As CCtlAryLabel = CType(oCtlAryClm, CCtlAryLabel)

            oCtlAry.item(iLine).ForeColor = System.Drawing.SystemColors.Window
            oCtlAry.item(iLine).BackColor = System.Drawing.Color.DeepSkyBlue

        Next
    End Sub

    '-----------------------------------
    '基本処理(行単位)
    '   行移動前の処理
    '   未入力チェック(色変更)、基本項目チェック、各制御部品共通処理の呼び出し、その他の行単位の処理を行います。
    '-----------------------------------
    Private Sub p_oIAry_evt_IAry_LeaveLine(ByVal sender As GalriVik.CIAry, ByVal iLine As Integer) Handles p_oIAry.evt_LeaveLine
        ' This undoes the GotLine highlight by restoring each label's original colors kept in
        ' oAttribute, so the two handlers must stay paired.
        For Each oCtlAryClm As CCtlAry In oIAry.oCol
            Dim oCtlAry As CCtlAryLabel = CType(oCtlAryClm, CCtlAryLabel)
            Dim oLabel As CLabel = oCtlAry.item(iLine)
            oLabel.BackColor = oLabel.oAttribute.oOrgBColor
            oLabel.ForeColor = oLabel.oAttribute.oOrgFColor

        Next
    End Sub

#End Region

#Region "   パラメータ用クラス "
    ''' <summary>
    ''' Carries everything Init and Body_Disp need: the title, the SQL pieces, the column
    ''' definitions and the search items. sWhere and sOrder are pasted into the SQL text as they
    ''' are.
    ''' </summary>
    Public Class CLstWin_Parameter
        Private p_sTitle As String
        Private p_sSelectFrom As String
        Private p_sWhere As String
        Private p_sOrder As String
        Private p_sSearchKanjiColName As String
        Private p_sSearchKanaColName As String
        ''' <summary>
        ''' Starts as an empty list, so a window with no columns builds no labels instead of
        ''' failing.
        ''' </summary>
        Private p_oLstWinCol As New Generic.List(Of IDBCol)
        Private p_bAutoSearch As Boolean
        Private p_bNecessarySearch As Boolean

        Public Property sTitle() As String
            Get
                Return p_sTitle
            End Get
            Set(ByVal value As String)
                p_sTitle = value
            End Set
        End Property
        Public Property sSelectFrom() As String
            Get
                Return p_sSelectFrom
            End Get
            Set(ByVal value As String)
                p_sSelectFrom = value
            End Set
        End Property
        Public Property sWhere() As String
            Get
                Return p_sWhere
            End Get
            Set(ByVal value As String)
                p_sWhere = value
            End Set
        End Property
        Public Property sOrder() As String
            Get
                Return p_sOrder
            End Get
            Set(ByVal value As String)
                p_sOrder = value
            End Set
        End Property
        Public Property sSearchKanjiColName() As String
            Get
                Return p_sSearchKanjiColName
            End Get
            Set(ByVal value As String)
                p_sSearchKanjiColName = value
            End Set
        End Property
        Public Property sSearchKanaColName() As String
            Get
                Return p_sSearchKanaColName
            End Get
            Set(ByVal value As String)
                p_sSearchKanaColName = value
            End Set
        End Property

        Public Property oLstWinCol() As Generic.List(Of IDBCol)
            Get
                Return p_oLstWinCol
            End Get
            Set(ByVal value As Generic.List(Of IDBCol))
                p_oLstWinCol = value
            End Set
        End Property

        Public Property bAutoSearch() As Boolean
            Get
                Return p_bAutoSearch
            End Get
            Set(ByVal value As Boolean)
                p_bAutoSearch = value
            End Set
        End Property
        Public Property bNecessarySearch() As Boolean
            Get
                Return p_bNecessarySearch
            End Get
            Set(ByVal value As Boolean)
                p_bNecessarySearch = value
            End Set
        End Property

        ''' <summary>
        ''' 検索アイテム
        ''' </summary>
        ''' <remarks></remarks>
        Public oSearchItems As CSearchItems

    End Class
#End Region

    '  追加検索条件関連
    Public Class CSearchItem
        ''' <summary>
        '''     検索で使用するコントロール
        ''' </summary>
        ''' <remarks></remarks>
        Public oCtl As IBaseCtl
        ''' <summary>検索条件（[VALUE]がオブジェクトの値に置き換えられる）</summary>
        ''' <remarks></remarks>
        Public sWhere As String
        ''' <summary>項目名</summary>
        ''' <remarks></remarks>
        Public sTitle As String
    End Class
    ''' <summary>
    ''' 検索アイテム
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CSearchItems

        ''' <summary>
        ''' Left as Nothing until Items is first read, which creates it.
        ''' </summary>
        Private p_oItems As List(Of CSearchItem)
        ''' <summary>
        ''' 追加アイテム
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Items() As List(Of CSearchItem)
            Get
                If IsNothing(p_oItems) = True Then p_oItems = New List(Of CSearchItem)
                Return p_oItems
            End Get
            Set(ByVal value As List(Of CSearchItem))
                ' The setter copies the given list, so later changes to the caller's list do not
                ' affect the items; passing Nothing throws from the List constructor.
                p_oItems = New List(Of CSearchItem)(value)
            End Set
        End Property

        ''' <summary>
        ''' 追加アイテムの追加
        ''' </summary>
        ''' <param name="wsWhere">検索条件（[VALUE]がオブジェクトの値に置き換えられる）</param>
        ''' <remarks></remarks>
        Public Sub AddSearchItem(ByVal woCtl As IBaseCtl, _
                                 ByVal wsWhere As String, _
                                 ByVal wsTitle As String)

            ' Items are appended in call order, which is the order of the search panels in
            ' frSearch and of the AND conditions in Body_Disp.
            Dim oItem As New CLstwin.CSearchItem
            oItem.oCtl = woCtl
            oItem.sWhere = wsWhere
            oItem.sTitle = wsTitle

            Items.Add(oItem)
        End Sub


    End Class
End Class
