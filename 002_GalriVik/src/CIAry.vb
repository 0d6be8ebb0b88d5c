''' <summary>
''' [明細表示フォームクラス]
''' </summary>
''' <remarks>明細を表示するコントロールにAdapterとしてふるまう低レベルオンライン用クラス</remarks>
Public Class CIAry
#Region "CONST"
    Friend Const pC_iDefultLineMargin As Integer = 1 ''' <summary>ラインとラインの隙間</summary>
    ''' <summary>
    ''' Width in pixels of the row-number column that Init builds when eMakeRowTitle is Yes; its
    ''' title and body labels are placed this far left of the first column's title and body control.
    ''' </summary>
    Private Const pC_iDefaultRowTitleWidth As Integer = 30
    ''' <summary>
    ''' Scroll bar width, used three ways in Init: subtracted from the panel height before the line
    ''' count is worked out, taken (plus one pixel) off the panel width, and given to the new scroll
    ''' bar as its width.
    ''' </summary>
    Private Const pC_iScrollBarWidth As Integer = 17
    Private Const pC_iScrollBarMargin As Integer = 1
    ''' <summary>
    ''' Column name of the row-number column. Init uses it as the column's sColName and its title
    ''' text, and AddNewLine writes new row numbers into the buffer under this name.
    ''' </summary>
    Private Const pC_sRowTitleColname As String = "No"
    ''' <summary>
    ''' Extra integer column added only to DataTable copies of the buffer. It holds each row's place
    ''' in the order taken before any sort, so sorting on it gives that order back.
    ''' </summary>
    Private Const pC_sReadOrderColname As String = "_ReadOrder"
    ''' <summary>
    ''' Name and base name of the row-number body label. Because oCol is keyed by base name, this is
    ''' the key that Disp, ClearLine, Delete and AddNewLine use to reach the row-number cell of a
    ''' screen line.
    ''' </summary>
    Private Const pC_sRowTitleCtlName As String = "lblCIAryBodyNo"
    Private Const pC_sRowTitleCtlLabelName As String = "lblCIAryBodyNoTitle"
    ''' <summary>
    ''' Column ID given to the row-number column. Read and Delete write row numbers to the buffer
    ''' through this ID, and the ID loop in Init leaves it unchanged because it skips that column or
    ''' only fills names for IDs of zero or more.
    ''' </summary>
    Private Const pC_iRowTitleColID As Integer = -1

    ''' <summary>
    ''' Back colour of the row-number cell on a row marked for deletion. Disp and Delete set it, and
    ''' ClearLine sets the cell back to the normal control colour.
    ''' </summary>
    Private Const pC_oDellineBackColor As KnownColor = System.Drawing.KnownColor.LightCoral
#End Region
    ''' <summary>
    ''' AddNewRow is the only mode in which AddNewLine grows the buffer and Disp shows a blank entry
    ''' line. ReadOnly_enum turns off WriteBuff, forces NoUpdate and needs no check control. Locked
    ''' has Disp lock every line it fills.
    ''' </summary>
    Public Enum enum_InputMode
        InputFixedRow = 0
        AddNewRow = 1
        ReadOnly_enum = 2
        Locked = 3
    End Enum
    Public Enum enum_MakeRowTitle
        Yes = 0
        No = 1
    End Enum
    Public Enum enum_AlloErrMsg
        Yes = 0
        No = 1
    End Enum
    Public Enum enum_FixedCol
        Yes = 0
        No = 1
    End Enum
#Region "Event_handler_"
    ''' <summary>
    '''初期化時発生イベント
    ''' </summary>
    ''' <param name="Sender">CIaryオブジェクト</param>
    ''' <remarks></remarks>
    Public Event evt_Init(ByVal sender As CIAry)
    ''' <summary>
    ''' Raised once, as the last step of a successful Init, after the controls, buffer and scroll
    ''' bar all exist.
    ''' </summary>
    Public Sub OnInit()
        RaiseEvent evt_Init(Me)
    End Sub
    ''' <summary>
    '''明細ラインチェック時発生イベント
    ''' </summary>
    ''' <param name="Sender">CIaryオブジェクト</param>
    ''' <param name="ILine">明細ライン番号</param>
    ''' <param name="ebFlg">エラーメッセージ表示するか否かフラグ(enum_AlloErrMsgを返答)</param>
    ''' <param name="bCancel">イベント内でチェックエラーがあった場合、Trueに</param>
    ''' <remarks></remarks>
    Public Event evt_CheckLine(ByVal sender As CIAry, ByVal iLine As Integer, ByVal eMsgflg As enum_AlloErrMsg, ByRef bCancel As Boolean)
    ''' <summary>
    ''' bCancel is passed ByRef, so a handler reports a failed check by setting it True. Every
    ''' caller in this class sets it False first and treats True as "stay on this line".
    ''' </summary>
    Public Sub OnCheckLine(ByVal iLine As Integer, ByVal eMsgFlg As enum_AlloErrMsg, ByRef bCancel As Boolean)
        RaiseEvent evt_CheckLine(Me, iLine, eMsgFlg, bCancel)
    End Sub
    ''' <summary>
    ''' 明細入力時発生イベント
    ''' </summary>
    ''' <param name="sender">CIaryオブジェクト</param>
    ''' <remarks></remarks>
    Public Event evt_GotLine(ByVal sender As CIAry, ByVal iLine As Integer)
    ''' <summary>
    ''' Callers raise this with a screen line index, not a buffer index.
    ''' </summary>
    Public Sub OnGotLine(ByVal iLine As Integer)
        RaiseEvent evt_GotLine(Me, iLine)
    End Sub
    ''' <summary>
    '''　明細ライン離脱時発生イベント 
    ''' </summary>
    ''' <param name="sender">CIaryオブジェクト</param>
    ''' <remarks></remarks>
    Public Event evt_LeaveLine(ByVal sender As CIAry, ByVal iLine As Integer)
    Public Sub OnLeaveLine(ByVal iLine As Integer)
        RaiseEvent evt_LeaveLine(Me, iLine)
    End Sub
    ''' <summary>
    ''' バッファーに新規行作成時発生イベント
    ''' </summary>
    ''' <param name="sender">CIaryオブジェクト</param>
    ''' <remarks></remarks>
    Public Event evt_NewBuffLine(ByVal sender As CIAry, ByVal iLine As Integer)
    ''' <summary>
    ''' Raised by AddNewLine with the buffer index of the row it has just added, after the row
    ''' exists and has its row number.
    ''' </summary>
    Public Sub OnNewBuffLine(ByVal iLine As Integer)
        RaiseEvent evt_NewBuffLine(Me, iLine)
    End Sub
    ''' <summary>
    ''' 画面に新規行表示時発生イベント
    ''' </summary>
    ''' <param name="sender">CIaryオブジェクト</param>
    ''' <remarks></remarks>
    Public Event evt_NewScnLine(ByVal sender As CIAry, ByVal iLIne As Integer)
    ''' <summary>
    ''' Raised with a screen line index when a blank entry line is shown, from AddNewLine or from
    ''' the end of Disp.
    ''' </summary>
    Public Sub OnNewScnLine(ByVal iLIne As Integer)
        RaiseEvent evt_NewScnLine(Me, iLIne)
    End Sub
    Public Event evt_DeleteLineMark(ByVal sender As CIAry, ByVal iLine As Integer)
    ''' <summary>
    ''' Raised by Delete in mark mode with the current screen line. OnDeleteData, by contrast, gets
    ''' a buffer index.
    ''' </summary>
    Public Sub OnDeleteLineMark(ByVal iLine As Integer)
        RaiseEvent evt_DeleteLineMark(Me, iLine)
    End Sub
    Public Event evt_DeleteData(ByVal sender As CIAry, ByVal iLine As Integer)
    ''' <summary>
    ''' Raised by Delete in BufferDelete mode with the buffer index of the row, before the buffer
    ''' removes it.
    ''' </summary>
    Public Sub OnDeleteData(ByVal iLine As Integer)
        RaiseEvent evt_DeleteData(Me, iLine)
    End Sub
    Public Event evt_ValidLine(ByVal sender As CIAry, ByVal iLine As Integer, ByRef bValidflg As Boolean)
    ''' <summary>
    ''' Re-raised from the buffer's own evt_ValidLine; a handler sets bValidflg ByRef to give its
    ''' answer back to the buffer.
    ''' </summary>
    Public Sub OnValidLine(ByVal iLine As Integer, ByRef bValidflg As Boolean)
        RaiseEvent evt_ValidLine(Me, iLine, bValidflg)
    End Sub
    Public Event evt_ValidBuff(ByVal sender As CIAry, ByVal iBuffLine As Integer, ByRef bValidFlg As Boolean)
    ''' <summary>
    ''' Same pattern as OnValidLine, but for a buffer row index. It is reached through ValidBuff,
    ''' which Disp uses to find the last row worth showing and Check uses to drop rows.
    ''' </summary>
    Public Sub OnValidBuff(ByVal iBuffLine As Integer, ByRef bValidFlg As Boolean)
        RaiseEvent evt_ValidBuff(Me, iBuffLine, bValidFlg)
    End Sub
    Public Event evt_BuffToScn(ByVal sender As CIAry, ByVal iBLine As Integer, ByVal iSLine As Integer)
    Public Sub OnBuffToScn(ByVal iBLine As Integer, ByVal iSLine As Integer)
        RaiseEvent evt_BuffToScn(Me, iBLine, iSLine)
    End Sub
    Public Event evt_GetBuffFromDB(ByVal sender As CIAry, ByVal IBline As Integer)
    Public Sub OnGetBuffFromDB(ByVal IBline As Integer)
        RaiseEvent evt_GetBuffFromDB(Me, IBline)
    End Sub
    Public Event evt_ScnToBuff(ByVal sender As CIAry, ByVal iBLine As Integer, ByVal iSLine As Integer)
    Public Sub OnScnToBuff(ByVal iBLine As Integer, ByVal iSLine As Integer)
        RaiseEvent evt_ScnToBuff(Me, iBLine, iSLine)
    End Sub
    ''' <summary>
    ''' 明細クリック時発生イベント
    ''' </summary>
    ''' <param name="sender">CCtlAryオブジェクト</param>
    ''' <remarks></remarks>
    Public Event evt_Click(ByVal sender As CCtlAry, ByVal iSLine As Integer)
    Public Sub OnClick(ByVal woSender As CCtlAry, ByVal iSLine As Integer)
        ' Unlike most events here, the sender is the column wrapper that was clicked, so a handler
        ' can tell which column the click came from.
        RaiseEvent evt_Click(woSender, iSLine)
    End Sub
    Public Event evt_DoubleClick(ByVal sender As CIAry, ByVal iSLine As Integer)
    Public Sub OnDoubleClick(ByVal iSLine As Integer)
        RaiseEvent evt_DoubleClick(Me, iSLine)
    End Sub
    Public Event evt_Leave(ByVal sender As CCtlAry, ByVal iSLine As Integer)
    Public Sub OnLeave(ByVal woSender As CCtlAry, ByVal iSLine As Integer)
        ' Passes on the column wrapper as sender, as OnClick does. evthdl_Leave raises it last,
        ' after its own line and buffer handling.
        RaiseEvent evt_Leave(woSender, iSLine)
    End Sub
#End Region
    ''' <summary>行番号列作成フラグ</summary>
    Public Property eMakeRowTitle() As enum_MakeRowTitle
        Get
            Return p_eMakeRowTitle
        End Get
        Set(ByVal value As enum_MakeRowTitle)
            p_eMakeRowTitle = value
        End Set
    End Property
    Private p_eMakeRowTitle As enum_MakeRowTitle

    ''' <summary>コントロールの行数</summary>
    ''' <remarks></remarks>
    Public Property iLines() As Integer
        Get
            Return p_iLines
        End Get
        Set(ByVal value As Integer)
            p_iLines = value
        End Set
    End Property
    ''' <summary>
    ''' Number of screen lines the detail area has. Init works it out from the panel height, and
    ''' ResetScnLine changes it.
    ''' </summary>
    Private p_iLines As Integer

    ''' <summary>画面上の現在行</summary>
    ''' <remarks></remarks>
    Public Property iCurScreenLine() As Integer
        Get
            Return p_iCurScreenLine
        End Get
        Set(ByVal value As Integer)
            ' -1 means no line has been selected yet. ChangeRow, Disp and the scroll handler each
            ' take that case apart.
            p_iCurScreenLine = value
        End Set
    End Property
    ''' <summary>画面上の現在行</summary>
    Private p_iCurScreenLine As Integer

    ''' <summary>現在表示されている明細の開始行オフセット</summary>
    ''' <remarks></remarks>
    Public Property iCurDspTopLine() As Integer
        Get
            Return p_iCurDspTopLine
        End Get
        Set(ByVal value As Integer)
            p_iCurDspTopLine = value
        End Set
    End Property
    Private p_iCurDspTopLine As Integer

    ''' <summary>スクロールバー用オブジェクト</summary>
    ''' <remarks></remarks>
    Public Property oVscrBar() As CVscrollBar
        Get
            Return p_oVscrBar
        End Get
        Set(ByVal value As CVscrollBar)
            p_oVscrBar = value
        End Set
    End Property
    Private p_oVscrBar As CVscrollBar

    ''' <summary>明細データ読込みモード</summary>
    ''' <remarks></remarks>
    Public Property eInputMode() As enum_InputMode
        Get
            Return p_eInputMode
        End Get
        Set(ByVal value As enum_InputMode)
            p_eInputMode = value
        End Set
    End Property
    ''' <summary>
    ''' Copied from the parameters in Init; the mode then decides whether rows can be added, whether
    ''' screen values are written back, and whether lines are locked.
    ''' </summary>
    Private p_eInputMode As enum_InputMode

    ''' <summary>最大明細行数プロパティー</summary>
    ''' <value>バッファ作成の段階で設定する</value>
    Public Property iMaxLLines() As Integer
        Get
            Return p_iMaxLLines
        End Get
        Set(ByVal value As Integer)
            p_iMaxLLines = value
        End Set
    End Property
    ''' <summary>
    ''' Upper bound for adding rows. AddNewLine adds a row only while its index is below iMaxLLines
    ''' - 1, and Disp shows the blank entry line only while the next index is at most iMaxLLines -
    ''' 1.
    ''' </summary>
    Private p_iMaxLLines As Integer

    ''' <summary>チェック用コントロール</summary>
    ''' <remarks></remarks>
    Public Property oCheckCtl() As Control
        Get
            Return p_oCheckCtl
        End Get
        Set(ByVal value As Control)
            p_oCheckCtl = value
        End Set
    End Property
    ''' <summary>
    ''' The form command button for the first check function ID. Moving focus to it, with
    ''' bForceCheckFlg set, is how Check and the scroll handler make the form run its checks on the
    ''' control being left.
    ''' </summary>
    Private p_oCheckCtl As Control
    ''' <summary>行間</summary>
    ''' <remarks></remarks>
    Public Property iLineHeight() As Integer
        Get
            Return p_iLineHeight
        End Get
        Set(ByVal value As Integer)
            p_iLineHeight = value
        End Set
    End Property
    ''' <summary>
    ''' Height of one detail line: from the top of the highest body control to the bottom of the
    ''' lowest, plus the line margin from the parameters.
    ''' </summary>
    Private p_iLineHeight As Integer

    ''' <summary>明細壱行あたりコントロールリスト、key=name</summary>
    ''' <remarks></remarks>
    Public Property oCol() As CDic(Of String, CCtlAry)
        Get
            Return p_oCol
        End Get
        Set(ByVal value As CDic(Of String, CCtlAry))
            p_oCol = value
        End Set
    End Property
    ''' <summary>
    ''' One wrapper per column, keyed by the base name of the control it was made from. Init adds a
    ''' wrapper here in the same pass that adds the name to oColnum.
    ''' </summary>
    Private p_oCol As New CDic(Of String, CCtlAry)


    ''' <summary>明細壱行あたりコントロールリスト、key=ID</summary>
    ''' <remarks></remarks>
    Private p_oCtlAryByID As New CDic(Of Int32, CCtlAry)
    Public Property oCtlAryByID() As CDic(Of Int32, CCtlAry)
        Get
            Return p_oCtlAryByID
        End Get
        Set(ByVal value As CDic(Of Int32, CCtlAry))
            p_oCtlAryByID = value
        End Set
    End Property

    Public ReadOnly Property oCtlAry(ByVal wiID As Integer) As CCtlAry
        Get
            Return oCtlAryByID(wiID)
        End Get
    End Property

    Default Public Overloads Property item(ByVal wiID As Integer, Optional ByVal iIndex As Integer = -1) As Str
        Get
            ' -1 means the current row, the buffer index that getLLine_ScnCurLine returns.
            If iIndex = -1 Then
                iIndex = Me.getLLine_ScnCurLine
            End If
            Return oBuffer.Item(wiID, iIndex)
        End Get
        Set(ByVal value As Str)
            If iIndex = -1 Then
                iIndex = Me.getLLine_ScnCurLine
            End If
            ' The buffer is always written. The screen is written only when the row lies on the
            ' current page and the column has a control.
            oBuffer.Item(wiID, iIndex) = value
            If Me.getLLine_ScnTopLine <= iIndex _
            And iIndex < Me.getLLine_ScnTopLine + Me.iLines _
            And Not IsNothing(oBuffer(wiID).oCtl) Then
                ' The row's control is on screen line iIndex less the top line.
                Dim iLine As Integer = iIndex - Me.getLLine_ScnTopLine
                oBuffer(wiID).oCtl.item(iLine).sBufferValue = value
                ' The control's own checks and formatting are run again so that a value set from
                ' code shows the same way as one typed in.
                If TypeOf (oBuffer(wiID).oCtl.item(iLine)) Is IBaseCtl_KeypressCtrl Then
                    CType(oBuffer(wiID).oCtl.item(iLine), IBaseCtl_KeypressCtrl).Check()
                End If
                If TypeOf (oBuffer(wiID).oCtl.item(iLine)) Is IBaseCtl_Format Then
                    CType(oBuffer(wiID).oCtl.item(iLine), IBaseCtl_Format).Formating()
                End If
            End If
        End Set
    End Property
    Default Public Overloads ReadOnly Property item(ByVal wsColName As String, Optional ByVal iIndex As Integer = -1) As Str
        Get
            ' Turns the column name into the buffer's column ID and reads through the ID-based
            ' item, so the same -1 default (the current row) applies.
            Return Item(oBuffer.oColData.getKey(wsColName), iIndex)
        End Get
    End Property


    ''' <summary>コントロールNoリスト</summary>
    ''' <remarks></remarks>
    Public Property oColnum() As List(Of String)
        Get
            Return p_oColnum
        End Get
        Set(ByVal value As List(Of String))
            p_oColnum = value
        End Set
    End Property
    ''' <summary>
    ''' Control base names in the order of the parameter list, after the row-number column has been
    ''' put in front. When eMakeRowTitle is Yes, index 0 is the row-number column, which is why
    ''' SetFocusLine starts from index 1 in that case.
    ''' </summary>
    Private p_oColnum As New List(Of String)
    ''' オブジェクトが有効な（処理中）のか否か
    ''' <remarks></remarks>
    Public Property bProcessFlg() As Boolean
        Get
            Return p_bProcessFlg
        End Get
        Set(ByVal value As Boolean)
            p_bProcessFlg = value
        End Set
    End Property
    ''' <summary>
    ''' Every event handler and most public actions do nothing while this is False. Init leaves it
    ''' False, so a caller must call Process(True) before input is taken. Code also sets it False
    ''' briefly around setting the scroll bar value, so the ValueChanged handler ignores that
    ''' change.
    ''' </summary>
    Private p_bProcessFlg As Boolean

    ''' <summary>ページ変更中ならtrue</summary>
    Public Property bPageChgFlg() As Boolean
        Get
            Return p_bPageChgFlg
        End Get
        Set(ByVal value As Boolean)
            p_bPageChgFlg = value
        End Set
    End Property
    ''' <summary>
    ''' True only while Disp runs. MovePage, the Enter/Tab page step and the scroll handler refuse
    ''' to start another page change while it is set.
    ''' </summary>
    Private p_bPageChgFlg As Boolean
    ''' <summary>
    ''' クラスが所属しているフォーム
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property oFrm() As CForm
        Get
            Return p_oFrm
        End Get
        Set(ByVal Value As CForm)
            p_oFrm = Value
        End Set
    End Property
    Private p_oFrm As CForm
    Private p_eDeleteMode As CBufferAry.enum_DelteMode
    ''' <summary>最終回数コントロール</summary>
    ''' <remarks></remarks>
    Public Property oLastCtl() As CCtlAry
        Get
            Return p_oLastCtl
        End Get
        Set(ByVal value As CCtlAry)
            p_oLastCtl = value
        End Set
    End Property
    ''' <summary>
    ''' Set in Init to the wrapper of the last name in oColnum.
    ''' </summary>
    Private p_oLastCtl As CCtlAry

    ''' <summary>明細バッファリストオブジェクト</summary>
    ''' <remarks></remarks>
    Private WithEvents p_oBuffer As CBufferAry
    Public Property oBuffer() As CBufferAry
        Get
            Return p_oBuffer
        End Get
        Set(ByVal value As CBufferAry)
            p_oBuffer = value
        End Set
    End Property
    ''' <summary>明細Ary用コントロールパラメータオブジェクト</summary>
    ''' <remarks>キー＝明細Aryのコントロールの名前</remarks>
    Public Property oColCtlParm() As CDic(Of String, CIAry_ColCtlParm)
        Get
            Return p_oColCtlParm
        End Get
        Set(ByVal value As CDic(Of String, CIAry_ColCtlParm))
            p_oColCtlParm = value
        End Set
    End Property
    ''' <summary>
    ''' Keyed by control base name, like oCol, and holding the parameter object each column was
    ''' built from. The title resize handler uses it to get from a control name to its column name.
    ''' </summary>
    Private p_oColCtlParm As New CDic(Of String, CIAry_ColCtlParm)
    ''' <summary>最大データ行数</summary>
    ''' <remarks></remarks>
    Property iMaxRecordCnt() As Integer
        Get
            Return p_iMaxRecordCnt
        End Get
        Set(ByVal value As Integer)
            p_iMaxRecordCnt = value
        End Set
    End Property
    ''' <summary>
    ''' -1 means no fixed record count, and Disp then sizes the scroll bar from the buffer.
    ''' setMaxCount fixes the maximum, and Disp then leaves it alone.
    ''' </summary>
    Private p_iMaxRecordCnt As Integer = -1
    ''' <summary>タイトルオブジェクト</summary>
    ''' <remarks></remarks>
    Public Property oTitle() As CDic(Of String, CLabel)
        Get
            Return p_oTitle
        End Get
        Set(ByVal value As CDic(Of String, CLabel))
            p_oTitle = value
        End Set
    End Property
    ''' <summary>
    ''' Title labels keyed by column name. The sort handler builds its sort string from these keys,
    ''' so they must also be column names in the buffer's DataTable.
    ''' </summary>
    Private p_oTitle As New CDic(Of String, CLabel)

    ''' <summary>取得データー</summary>
    ''' <remarks>ソート用、あとにかならず消す</remarks>
    Public Property oRawData() As DataTable
        Get
            Return p_oRawData
        End Get
        Set(ByVal value As DataTable)
            p_oRawData = value
        End Set
    End Property
    ''' <summary>
    ''' A copy of the buffer taken when the first sort begins, then replaced by each sorted result.
    ''' Its _ReadOrder column remembers the order the rows were in before any sort.
    ''' </summary>
    Private p_oRawData As DataTable

    ''' <summary>
    '''　明細オブジェクト初期化処理、全画面作成時にすべてのコントロールを用意、処理の必要・不必要を切り分ける為に、バッファを設定する
    ''' </summary>
    ''' <returns>成否</returns>
    ''' <remarks></remarks>
    Public Function Init(ByVal oPrm As CIAry_Parameters) As Boolean
        Dim wiHeight As Integer
        Dim wiTop As Integer
        Dim wiLeft As Integer
        Dim wiMax As Integer = Integer.MaxValue
        Dim wiMin As Integer = 0
        Dim wflg As Boolean
        Dim wiCt As Integer
        Dim wsCtlName As String
        Dim wiIndex As Integer
        Dim wPanel As Panel
        Dim woOldPanel As Panel
        Dim woTLP As TableLayoutPanel
        Dim wCellPos As TableLayoutPanelCellPosition
        Dim woTitleCtl As Control
        Dim woCtlParm As CIAry_ColCtlParm
        Dim wctl As Control
        Dim wTitle As CLabel
        Dim wColCap As CLabel
        Dim wCont As CIAry_ColCtlParm
        Dim wi As Integer
        Dim wParm As CIAry_ColCtlParm
        Dim wCtlText As CCtlAryText
        Dim wTxt As CTextBox
        Dim wCtlCombo As CCtlAryComboBox
        Dim wCombo As CComboBox
        Dim wCtlDateTime As CCtlAryDateTimePicker
        Dim wDatetime As CDateTimePicker
        Dim wCtlButton As CCtlAryButton
        Dim wButton As CButton
        Dim wCtlLabel As CCtlAryLabel
        Dim wLabel As CLabel
        Dim wCtlCheck As CCtlAryCheckbox
        Dim wChk As CCheckBox
        Dim wiCtIndex As Integer
        Dim wstr As String

        ' Init needs at least one column control, because the detail panel, the form and the
        ' scroll bar position are all found from the first one.
        If IsNothing(oPrm.oCtls) Then
            wstr = "IAryの動作に必要なコントロールが設定されていません。"
            CMsg.Critical(wstr)
            Return False
        End If
        If oPrm.oCtls.Count = 0 Then
            wstr = "IAryの動作に必要なコントロールが設定されていません。"
            CMsg.Critical(wstr)
            Return False
        End If


        ' A read-only detail area never updates, whatever update mode was asked for.
        If oPrm.eInputMode = CIAry.enum_InputMode.ReadOnly_enum Then
            oPrm.eUpdateMode = CIForm.enum_UpdateMode.NoUpdate
        End If
        ' The parent of the first body control is taken as the detail panel. If it sits in a
        ' TableLayoutPanel cell, it is moved into a new borderless panel that fills the same cell.
        ' The undocking and resizing done below then happen inside that wrapper, and the scroll
        ' bar is added beside the panel within the same cell.
        woOldPanel = oPrm.oCtls.Item(0).oBodyCtl.Parent
        If TypeOf woOldPanel.Parent Is TableLayoutPanel Then
            woTLP = CType(woOldPanel.Parent, TableLayoutPanel)
            wCellPos = woTLP.GetCellPosition(woOldPanel)
            wPanel = New Panel
            wPanel.Name = woOldPanel.Name & "_"
            wPanel.Width = woOldPanel.Width
            wPanel.Height = woOldPanel.Height
            wPanel.Dock = woOldPanel.Dock
            wPanel.Anchor = woOldPanel.Anchor
            wPanel.BorderStyle = BorderStyle.None
            woOldPanel.Parent = wPanel
            wPanel.Dock = DockStyle.Fill
            woTLP.SuspendLayout()
            woTLP.Controls.Add(wPanel, wCellPos.Column, wCellPos.Row)
            woTLP.ResumeLayout()
            woOldPanel.Dock = DockStyle.Fill
        End If
        ' Builds a row-number column: a title label and a Fixed3D body label, placed the
        ' row-number width to the left of the first column and put in front of the list. It is
        ' marked fixed, so it stays out of the horizontally scrolling part.
        If oPrm.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
            woTitleCtl = oPrm.oCtls.Item(0).oTitleLabel
            wctl = oPrm.oCtls.Item(0).oBodyCtl
            woCtlParm = New CIAry_ColCtlParm
            woCtlParm.iEnumID = pC_iRowTitleColID
            'colnum列名
            woCtlParm.sColName = Me.pC_sRowTitleColname
            'コントロールパラメータにタイトルオブジェクトを設定
            wTitle = New CLabel
            wTitle.Text = Me.pC_sRowTitleColname
            wTitle.Top = CType(woTitleCtl, CLabel).Top
            wTitle.Left = CType(woTitleCtl, CLabel).Left - Me.pC_iDefaultRowTitleWidth
            wTitle.Width = Me.pC_iDefaultRowTitleWidth
            wTitle.Height = CType(woTitleCtl, CLabel).Height
            wTitle.Name = Me.pC_sRowTitleCtlLabelName
            wTitle.Parent = CType(woTitleCtl, CLabel).Parent
            wTitle.BorderStyle = CType(woTitleCtl, CLabel).BorderStyle
            wTitle.TextAlign = ContentAlignment.MiddleCenter

            woCtlParm.oTitleLabel = wTitle
            'コントロールパラメータにコントロールオブジェクト（明細データ）設定
            wColCap = New CLabel
            wColCap.Text = ""
            wColCap.Top = wctl.Top
            wColCap.Left = wctl.Left - Me.pC_iDefaultRowTitleWidth
            wColCap.Width = Me.pC_iDefaultRowTitleWidth
            wColCap.Height = wctl.Height
            wColCap.Name = Me.pC_sRowTitleCtlName
            wColCap.BorderStyle = BorderStyle.Fixed3D
            wColCap.Parent = wctl.Parent
            wColCap.sBaseName = pC_sRowTitleCtlName
            wColCap.TextAlign = ContentAlignment.MiddleCenter

            woCtlParm.oBodyCtl = wColCap
            woCtlParm.eFixedCol = CIAry.enum_FixedCol.Yes
            oPrm.oCtls.Insert(0, woCtlParm)
        End If
        ' Despite the names, wiMax ends up as the smallest body control top and wiMin as the
        ' largest body control bottom. Example: tops of 20 and 20 with heights of 22 and 24 give
        ' 20 and 44, so with a margin of 1 the line height is 44 - 20 + 1 = 25.
        wiMax = Integer.MaxValue
        wiMin = 0
        For Each wCont In oPrm.oCtls
            If IsNothing(wCont.oBodyCtl) Then
                Continue For
            End If
            If wCont.oBodyCtl.Top < wiMax Then
                wiMax = wCont.oBodyCtl.Top
            End If
            If wCont.oBodyCtl.Top + wCont.oBodyCtl.Height > wiMin Then
                wiMin = wCont.oBodyCtl.Top + wCont.oBodyCtl.Height
            End If
        Next
        Me.iLineHeight = wiMin - wiMax + oPrm.iLineMargin
        ' The lines that fit below the first row's top, once the scroll bar width is held back.
        ' Example: a 300-pixel panel, a top of 20 and a line height of 25 give (300 - 17 - 20) /
        ' 25 = 10.52, rounded down to 10. Zero lines stops Init with a message and the default
        ' False result.
        Me.iLines = Num.RoundDown((woOldPanel.Height - Me.pC_iScrollBarWidth - wiMax) / Me.iLineHeight, 0)
        If Me.iLines = 0 Then
            wstr = "Iaryで明細に一行も表示できません。"
            CMsg.Errors(wstr)
            Exit Function
        End If
        ' The panel keeps its current position and size once undocked, then gives up room on the
        ' right for the scroll bar and a one-pixel gap.
        wiTop = woOldPanel.Top
        wiLeft = woOldPanel.Left
        wiHeight = woOldPanel.Height
        woOldPanel.Dock = Windows.Forms.DockStyle.None
        woOldPanel.Top = wiTop
        woOldPanel.Left = wiLeft
        woOldPanel.Height = wiHeight
        woOldPanel.Width = woOldPanel.Width - 1 - Me.pC_iScrollBarWidth
        woOldPanel.BorderStyle = BorderStyle.None

        ' Starts with a Maximum of 0 and one page equal to the screen line count. The bar's top
        ' lines up with the first body row, and its height runs down the rest of the panel less
        ' the scroll bar width.
        Me.oVscrBar = New CVscrollBar
        Me.oVscrBar.Maximum = 0
        Me.oVscrBar.LargeChange = Me.iLines
        Me.oVscrBar.SmallChange = 1
        Me.oVscrBar.Visible = True
        Me.oVscrBar.TabStop = False
        Me.oVscrBar.Top = woOldPanel.Top + oPrm.oCtls.Item(0).oBodyCtl.Top
        Me.oVscrBar.Left = woOldPanel.Left + woOldPanel.Width + 1
        Me.oVscrBar.Height = woOldPanel.Height - oPrm.oCtls.Item(0).oBodyCtl.Top - Me.pC_iScrollBarWidth
        Me.oVscrBar.Width = Me.pC_iScrollBarWidth
        AddHandler Me.oVscrBar.evt_MaximunChanged, AddressOf Me.evthdl_VScrollbar_MaxChanged
        AddHandler Me.oVscrBar.evt_MinimunCahnged, AddressOf Me.evthdl_VScrollbar_MinChanged
        AddHandler Me.oVscrBar.ValueChanged, AddressOf Me.evthdl_VscrollBarChange
        ' The form must be a CForm, because later code uses its oESkip, oCmdF, InitCtl and layout
        ' calls.
        Me.oFrm = CType(oPrm.oCtls.Item(0).oBodyCtl.FindForm, CForm)
        woOldPanel.Parent.Controls.Add(Me.oVscrBar)

        iCurDspTopLine = -1
        iCurScreenLine = -1
        eInputMode = oPrm.eInputMode
        iMaxLLines = oPrm.iMaxLLines
        eMakeRowTitle = oPrm.eMakeRowTitle

        ' Any mode that can be edited needs a check function ID, because focusing oCheckCtl is how
        ' row checks are forced before scrolling or saving.
        If Me.eInputMode <> CIAry.enum_InputMode.ReadOnly_enum Then
            If Me.oFrm.oESkip.iCheckFuncIDs.Count = 0 Then
                wstr = "チェック用コマンドボタンのIDが登録されていないため、チェック用コントロールを設定できません。"
                CMsg.Critical(wstr)
                Return False
            End If
            wiCt = Me.oFrm.oESkip.iCheckFuncIDs.Item(0)
            Me.oCheckCtl = Me.oFrm.oCmdF.Item(wiCt)
        End If

        ' Finds the last column marked fixed. Every column after it is moved into an inner panel
        ' that starts at the right edge of the last fixed column, and each is shifted left by the
        ' left of the first moving column so the first moving column starts at 0.
        wflg = False
        For Each ctl In oPrm.oCtls
            If ctl.eFixedCol = enum_FixedCol.Yes Then
                wflg = True
                Exit For

            End If
        Next
        If wflg = True Then
            wiMax = Integer.MaxValue
            For wiCt = 0 To oPrm.oCtls.Count - 1
                If oPrm.oCtls.Item(wiCt).eFixedCol = enum_FixedCol.Yes Then
                    wiMax = wiCt
                End If
            Next
            ' wiMax now points at the first non-fixed column; when every column is fixed, no inner
            ' panel is made.
            wiMax = wiMax + 1
            If wiMax <= oPrm.oCtls.Count - 1 Then
                wPanel = New Panel

                wPanel.Name = woOldPanel.Name & "_scroll"
                '明細部本体のtopと同じように
                wPanel.Top = 0
                '動く部分の直前の項目のleftとwidthから設定
                wPanel.Left = oPrm.oCtls(wiMax - 1).oBodyCtl.Left + oPrm.oCtls(wiMax - 1).oBodyCtl.Width
                '明細本体の高さと同じように
                wPanel.Height = woOldPanel.Height
                '明細部本体のwidth－前項目までの幅から設定
                wPanel.Width = woOldPanel.Width - oPrm.oCtls(wiMax).oBodyCtl.Left

                ' The inner panel only scrolls sideways when title resizing is in use, with 20
                ' pixels of spare room on the right.
                If Not oPrm.bUseTitleLableSizeChange Then
                    wPanel.AutoScroll = False
                Else
                    wPanel.AutoScroll = True
                    wPanel.AutoScrollMargin = New Size(20, 0)
                End If
                woOldPanel.Controls.Add(wPanel)
                wiIndex = oPrm.oCtls.Item(wiMax).oBodyCtl.Left
                For wiCt = wiMax To oPrm.oCtls.Count - 1
                    wPanel.Controls.Add(oPrm.oCtls.Item(wiCt).oBodyCtl)
                    wPanel.Controls.Add(oPrm.oCtls.Item(wiCt).oTitleLabel)
                    If Not IsNothing(oPrm.oCtls.Item(wiCt).oBodyCtl) Then
                        oPrm.oCtls.Item(wiCt).oBodyCtl.Left -= wiIndex
                    End If
                    If Not IsNothing(oPrm.oCtls.Item(wiCt).oTitleLabel) Then
                        oPrm.oCtls.Item(wiCt).oTitleLabel.Left -= wiIndex
                    End If
                Next
            End If
        End If
        ' Each body control is wrapped in the CCtlAry type that matches it, and Make is given the
        ' line count and line height. Its base name is set to its Name, and it is registered under
        ' that name. Buttons hook only Click, labels Click and DoubleClick, checkboxes Click,
        ' Enter and Leave; text, combo and date controls hook all six events.
        wsCtlName = ""
        For Each woCont In oPrm.oCtls
            If IsNothing(woCont) Then
                Continue For
            End If
            If IsNothing(woCont.oBodyCtl) Then
                Continue For
            End If
            wsCtlName = ""
            If TypeOf woCont.oBodyCtl Is CTextBox Then
                wTxt = CType(woCont.oBodyCtl, CTextBox)
                wTxt.Text = ""
                wTxt.sBaseName = wTxt.Name
                wCtlText = New CCtlAryText
                wCtlText.Make(wTxt, Me.iLines, Me.iLineHeight)
                AddHandler wCtlText.evt_AryEnter, AddressOf evthdl_Enter
                AddHandler wCtlText.evt_AryLeave, AddressOf evthdl_Leave
                AddHandler wCtlText.evt_AryClick, AddressOf evthdl_Click
                AddHandler wCtlText.evt_AryDoubleClick, AddressOf evthdl_DoubleClick
                AddHandler wCtlText.evt_KeyDown, AddressOf evthdl_KeyDown
                AddHandler wCtlText.evt_keyPress, AddressOf evthdl_KeyPress
                Me.oCol.Add(wTxt.sBaseName, wCtlText)
                wsCtlName = wTxt.sBaseName
            ElseIf TypeOf woCont.oBodyCtl Is CComboBox Then
                wCombo = CType(woCont.oBodyCtl, CComboBox)
                wCombo.Text = ""
                wCombo.sBaseName = wCombo.Name
                wCtlCombo = New CCtlAryComboBox
                wCtlCombo.Make(wCombo, Me.iLines, Me.iLineHeight)
                AddHandler wCtlCombo.evt_AryEnter, AddressOf evthdl_Enter
                AddHandler wCtlCombo.evt_AryLeave, AddressOf evthdl_Leave
                AddHandler wCtlCombo.evt_AryClick, AddressOf evthdl_Click
                AddHandler wCtlCombo.evt_AryDoubleClick, AddressOf evthdl_DoubleClick
                AddHandler wCtlCombo.evt_KeyDown, AddressOf evthdl_KeyDown
                AddHandler wCtlCombo.evt_keyPress, AddressOf evthdl_KeyPress
                Me.oCol.Add(wCombo.sBaseName, wCtlCombo)
                wsCtlName = wCombo.sBaseName

            ElseIf TypeOf woCont.oBodyCtl Is CDateTimePicker Then
                wDatetime = CType(woCont.oBodyCtl, CDateTimePicker)
                wDatetime.Text = ""
                wDatetime.sBaseName = wDatetime.Name
                wCtlDateTime = New CCtlAryDateTimePicker
                wCtlDateTime.Make(wDatetime, Me.iLines, Me.iLineHeight)
                AddHandler wCtlDateTime.evt_AryEnter, AddressOf evthdl_Enter
                AddHandler wCtlDateTime.evt_AryLeave, AddressOf evthdl_Leave
                AddHandler wCtlDateTime.evt_AryClick, AddressOf evthdl_Click
                AddHandler wCtlDateTime.evt_AryDoubleClick, AddressOf evthdl_DoubleClick
                AddHandler wCtlDateTime.evt_KeyDown, AddressOf evthdl_KeyDown
                AddHandler wCtlDateTime.evt_keyPress, AddressOf evthdl_KeyPress
                Me.oCol.Add(wDatetime.sBaseName, wCtlDateTime)
                wsCtlName = wDatetime.sBaseName


            ElseIf TypeOf woCont.oBodyCtl Is CButton Then
                wButton = CType(woCont.oBodyCtl, CButton)
                wButton.Text = ""
                wButton.sBaseName = wButton.Name
                wCtlButton = New CCtlAryButton
                wCtlButton.Make(wButton, Me.iLines, Me.iLineHeight)
                AddHandler wCtlButton.evt_AryClick, AddressOf evthdl_Click
                Me.oCol.Add(wButton.sBaseName, wCtlButton)
                wsCtlName = wButton.sBaseName
            ElseIf TypeOf woCont.oBodyCtl Is CLabel Then
                wLabel = CType(woCont.oBodyCtl, CLabel)
                wLabel.Text = ""
                wLabel.sBaseName = wLabel.Name
                wCtlLabel = New CCtlAryLabel
                wCtlLabel.Make(wLabel, Me.iLines, Me.iLineHeight)
                AddHandler wCtlLabel.evt_AryClick, AddressOf evthdl_Click
                AddHandler wCtlLabel.evt_AryDoubleClick, AddressOf evthdl_DoubleClick
                Me.oCol.Add(wLabel.sBaseName, wCtlLabel)
                wsCtlName = wLabel.sBaseName
            ElseIf TypeOf woCont.oBodyCtl Is CCheckBox Then
                wChk = CType(woCont.oBodyCtl, CCheckBox)
                wChk.Text = ""
                wChk.sBaseName = wChk.Name
                wCtlCheck = New CCtlAryCheckbox
                wCtlCheck.Make(wChk, Me.iLines, Me.iLineHeight)
                AddHandler wCtlCheck.evt_AryClick, AddressOf evthdl_Click
                AddHandler wCtlCheck.evt_AryEnter, AddressOf evthdl_Enter
                AddHandler wCtlCheck.evt_AryLeave, AddressOf evthdl_Leave
                Me.oCol.Add(wChk.sBaseName, wCtlCheck)
                wsCtlName = wChk.sBaseName
            End If
            Me.oColnum.Add(wsCtlName)
            Me.oColCtlParm.Add(wsCtlName, woCont)
            ' The original control is hidden once the wrapper has been made from it.
            woCont.oBodyCtl.Visible = False
        Next

        ' Each text column with a check object gets that check, and, when the text box names a
        ' linked name label, the wrapper of that label column.
        For Each wParm In oPrm.oCtls
            If TypeOf wParm.oBodyCtl Is CTextBox Then
                wTxt = CType(wParm.oBodyCtl, CTextBox)
                If IsNothing(wTxt.oCheck) Then
                    Continue For
                End If
                wCtlText = CType(Me.oCol.Item(wTxt.sBaseName), CCtlAryText)
                If Not IsNothing(wTxt.oNameCtl) Then
                    wCtlText.oNameCtl = CType(Me.oCol.Item(wTxt.oNameCtl.sBaseName), CCtlAryLabel)
                End If
                wCtlText.SetCheck(wTxt.oCheck)
            ElseIf TypeOf wParm.oBodyCtl Is CComboBox Then
            ElseIf TypeOf wParm.oBodyCtl Is CDateTimePicker Then
            End If
        Next
        Me.oLastCtl = Me.oCol.Item(Me.oColnum.Item(Me.oColnum.Count - 1))
        'cbufary生成時に列情報名を設定
        Me.oBuffer = New CBufferAry(oPrm.eColEnum, oPrm.eDeleteMode)
        Me.oBuffer.eUpdateMode = oPrm.eUpdateMode
        If oPrm.eUpdateMode = CIForm.enum_UpdateMode.SingleTable Then
            Me.oBuffer.sUpdateTableName = oPrm.sUpdateTableName
        End If
        ' With no column enum, each column takes its list position as its ID, except the
        ' row-number column at position 0, which keeps -1. With an enum, a column with an ID of
        ' zero or more whose name passes Str.IsSP takes its name from the buffer's column data.
        For wi = 0 To oPrm.oCtls.Count - 1
            If IsNothing(oPrm.eColEnum) Then
                If oPrm.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes And wi = 0 Then
                    Continue For
                Else
                    oPrm.oCtls(wi).iEnumID = wi
                End If
            ElseIf oPrm.oCtls(wi).iEnumID >= 0 And Str.IsSP(oPrm.oCtls(wi).sColName) Then
                oPrm.oCtls(wi).sColName = Me.oBuffer.oColData(oPrm.oCtls(wi).iEnumID)
            End If
        Next

        ' Registers every column with the buffer, linked to its wrapper when there is a body
        ' control. It also records each title by column name and hooks resize and sort events, and
        ' indexes each wrapper by ID.
        For Each wParm In oPrm.oCtls
            If Not IsNothing(wParm.oBodyCtl) Then
                Me.oBuffer.AddCol(wParm.iEnumID, wParm.sColName, _
                        Me.oCol.Item(CType(wParm.oBodyCtl, IBaseCtl).sBaseName), _
                        wParm.sDBColName, wParm.eDBAttribute)
            Else
                If wParm.iEnumID < 0 Then
                    Me.oBuffer.AddCol(wParm.iEnumID, wParm.sColName, Nothing, _
                        wParm.sDBColName, wParm.eDBAttribute)
                Else
                    Me.oBuffer.AddCol(wParm.iEnumID, CType(Nothing, CCtlAry), _
                       wParm.sDBColName, wParm.eDBAttribute)

                End If
            End If
            If Not IsNothing(wParm.oTitleLabel) Then
                Me.oTitle.Add(wParm.sColName, wParm.oTitleLabel)
                AddHandler wParm.oTitleLabel.evt_SizeChange, AddressOf evthdl_TitleLabel_SizeChanged
                AddHandler wParm.oTitleLabel.evt_SortOrderChanged, AddressOf evthdl_TitleLabel_SortOrderChanged
                AddHandler wParm.oTitleLabel.evt_SortOrderChanging, AddressOf evthdl_TitleLabel_SortOrderChanging
            End If
            If Not IsNothing(wParm.oBodyCtl) Then
                Me.oCtlAryByID.Add(wParm.iEnumID, Me.oCol.Item(CType(wParm.oBodyCtl, IBaseCtl).sBaseName))
            End If
        Next
        Me.oBuffer.Clear()
        wiCtIndex = 100
        For wiCt = 0 To Me.iLines - 1
            For Each ctl In Me.oCol
                CType(ctl(wiCt), Control).TabIndex = wiCtIndex
                wiCtIndex += 1
            Next
        Next

        ' Called once all line controls exist, so the form's own setup sees them.
        Me.oFrm.InitCtl()

        '明細の画面の初期化（データをクリアする）
        Me.ClearLine(0)
        For wiCt = 0 To Me.iLines - 1
            Me.VisibleLine(wiCt, False)
        Next
        Me.bProcessFlg = False
        Me.iMaxLLines = oPrm.iMaxLLines
        Me.OnInit()
        Return True
    End Function
    ''' <summary>タイトル変更時に各明細のサイズも修正</summary>
    ''' <param name="sender"></param>
    ''' <remarks>内部
    ''' <seealso cref="CLabel.evt_SizeChange"></seealso>
    ''' </remarks>
    Protected Sub evthdl_TitleLabel_SizeChanged(ByVal sender As CLabel)
        ' Titles are keyed by column name and columns by control name; ibase is the place in
        ' oColnum of the column under the resized title.
        Dim ibase As Integer = Me.oColnum.FindIndex(Function(s) Me.oColCtlParm.Item(s).sColName = Me.oTitle.getKey(sender))
        Dim wsCtlName As String = Me.oColnum.Item(ibase)
        Dim wiRD As Integer = sender.Width - CType(Me.oCol.Item(wsCtlName).oCol.Item(0), Control).Width
        Dim wlstWidth(0) As Integer
        wlstWidth(0) = sender.Width
        ' The columns that follow without a title of their own are under the same title.
        For wi = ibase + 1 To Me.oColnum.Count - 1
            If Me.oTitle.ContainsKey(Me.oColCtlParm.Item(Me.oColnum.Item(wi)).sColName) Then
                Exit For
            End If
            ReDim Preserve wlstWidth(wlstWidth.Length)
            wlstWidth(wlstWidth.Length - 1) = Me.oCol.Item(Me.oColnum.Item(wi)).Width
        Next
        Dim wiWidthTotal As Integer = 0
        For wi = 0 To wlstWidth.Length - 1
            wiWidthTotal += wlstWidth(wi)
        Next
        ' Shares the title width out in proportion to wlstWidth, and the last column takes what is
        ' left so the widths add up exactly. Example: a title of 120 and a following column of 40
        ' give a total of 160, so the first column gets CInt(120 × 0.75) = 90 and the last gets
        ' 30.
        Dim wiTotal As Integer = 0
        Dim wiNewWidth(wlstWidth.Length - 1) As Integer
        For wi = 0 To wlstWidth.Length - 1 - 1
            wiNewWidth(wi) = CInt(sender.Width * (wlstWidth(wi) / wiWidthTotal))
            wiTotal = wiTotal + wiNewWidth(wi)
        Next
        wiNewWidth(wiNewWidth.Length - 1) = sender.Width - wiTotal
        For wi = 0 To wiNewWidth.Length - 1
            wsCtlName = Me.oColnum.Item(wi + ibase)
            Me.oCol.Item(wsCtlName).Width = wiNewWidth(wi)
        Next
        ' Every column after the title's first, whether under the same title or not, is shifted by
        ' wiRD, and so is each title of a later column.
        For wi = ibase + 1 To Me.oColnum.Count - 1
            wsCtlName = Me.oColnum.Item(wi)
            If Me.oTitle.ContainsKey(Me.oColCtlParm.Item(wsCtlName).sColName) Then
                With Me.oTitle.Item(Me.oColCtlParm.Item(wsCtlName).sColName)
                    .Left = .Left + wiRD
                End With
            End If
            With Me.oCol.Item(wsCtlName)
                .Left = .Left + wiRD
            End With
        Next
    End Sub

    ''' <summary>
    ''' The order of the rows is taken only while no title has a sort order. Every sort reorders the
    ''' rows as they are then, edits included, and clearing all sort orders gives back that order.
    ''' </summary>
    Protected Sub evthdl_TitleLabel_SortOrderChanging(ByVal sender As CLabel)
        For Each wlbl As CLabel In Me.oTitle
            If wlbl.eSortOrder <> CLabel.enum_SortOrder.None Then
                Exit Sub
            End If
        Next
        ' The snapshot is taken only when no title is sorted yet. Each row's _ReadOrder is its
        ' current index, so row 0 gets 0, row 1 gets 1, and so on.
        Me.oRawData = oBuffer.getDataTable
        Me.oRawData.Columns.Add(pC_sReadOrderColname, GetType(Integer))
        For wi As Integer = 0 To Me.oRawData.Rows.Count - 1
            Me.oRawData.Rows(wi)(pC_sReadOrderColname) = wi
        Next
    End Sub
    ''' <summary>タイトルを押された時データをソートする</summary>
    ''' <param name="sender"></param>
    ''' <remarks>内部
    ''' <seealso cref="CLabel.evt_SortOrderChanged"></seealso>
    ''' </remarks>
    Protected Sub evthdl_TitleLabel_SortOrderChanged(ByVal sender As CLabel)
        With sender
            ' A title that is not sortable has no effect on the rows.
            If Not .bSortable Then
                Exit Sub
            End If
        End With
        'データをバッファから取得
        Dim wDT As DataTable
        Dim wDV As DataView

        ' The buffer's rows as they are now; oRawData holds each one's place in the order taken.
        wDT = oBuffer.getDataTable
        wDT.Columns.Add(pC_sReadOrderColname, GetType(Integer))
        For wi As Integer = 0 To wDT.Rows.Count - 1
            ' Row wi of the buffer lines up with row wi of oRawData, because the buffer was last
            ' loaded from that table in that order. A row added since then has no match and keeps
            ' its own index.
            wDT.Rows(wi)(pC_sReadOrderColname) = If(wi < Me.oRawData.Rows.Count, Me.oRawData.Rows(wi)(pC_sReadOrderColname), wi)
        Next
        wDV = New DataView(wDT)
        Dim wsCriteria As String = ""
        ' The sort string follows the order of the titles, not the order they were clicked in.
        ' Keys are column names, for example "Code ASC,Qty DESC", and must match the DataTable's
        ' columns. With no sort order the rows go back to the order taken.
        For Each wlbl As CLabel In Me.oTitle
            With wlbl
                If .eSortOrder <> CLabel.enum_SortOrder.None And wsCriteria <> "" Then
                    wsCriteria += ","
                End If
                If .eSortOrder = CLabel.enum_SortOrder.Asc Then
                    wsCriteria += Me.oTitle.getKey(wlbl) & " ASC"
                ElseIf .eSortOrder = CLabel.enum_SortOrder.Desc Then
                    wsCriteria += Me.oTitle.getKey(wlbl) & " DESC"
                End If
            End With
        Next
        ' With no sort set, sorting on _ReadOrder puts the rows back as they were when the
        ' snapshot was taken.
        wDV.Sort = If(wsCriteria = "", pC_sReadOrderColname, wsCriteria)
        ' The sorted copy becomes both the new snapshot and the buffer's contents, so _ReadOrder
        ' stays with its rows. ReDisp then redraws the same page.
        Dim wdt2 As DataTable = wDV.ToTable
        Me.oRawData = wdt2
        Me.oBuffer.setDataTable(wdt2)
        Me.ReDisp()


    End Sub
    ''' <summary>Colnumの設定が変わったとき、スクロールバーのPositionの設定するかもしれません。</summary>
    ''' <param name="sender"></param>
    ''' <remarks>内部
    ''' <seealso cref="CVscrollBar.evt_MaximunChanged"></seealso>
    ''' </remarks>
    Protected Sub evthdl_VScrollbar_MaxChanged(ByVal sender As CVscrollBar)

        ' Either bound changing may mean the rows now fit on one screen or no longer do, so
        ' visibility is worked out again.
        VScrbar_SetVisible()
    End Sub
    Protected Sub evthdl_VScrollbar_MinChanged(ByVal sender As CVscrollBar)
        VScrbar_SetVisible()

    End Sub

    Private Sub evthdl_Enter(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
        Dim wIScnLine As Integer

        ' Ignored while processing is off, which is also the case while code moves focus or sets
        ' the scroll bar itself.
        If Not Me.bProcessFlg Then
            Exit Sub
        End If

        wIScnLine = e.iIndex
        ' The current line is saved to the buffer before anything moves. If the move to another
        ' line fails its check, focus stays where it was and no row is added.
        Me.WriteBuff()
        If (Me.iCurScreenLine <> wIScnLine) Then
            If Not Me.ChangeRow(wIScnLine) Then
                Exit Sub
            End If
        End If
        ' Entering the blank line below the last row may create the next buffer row.
        Me.AddNewLine(wIScnLine)
    End Sub

    Private Sub evthdl_Leave(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
        Dim wIScnLine As Integer
        If Not Me.bProcessFlg Then
            Exit Sub
        End If
        wIScnLine = e.iIndex
        ' OnLeaveLine fires here only when the line being left is not the current line.
        If Me.iCurScreenLine <> wIScnLine Then
            Me.OnLeaveLine(wIScnLine)
        End If
        Me.AddNewLine(wIScnLine)

        ' The line goes to the buffer only when the buffer reports it as valid.
        If Me.oBuffer.ValidLine(wIScnLine) Then
            Me.WriteBuff()
        End If
        Me.OnLeave(sender, e.iIndex)
    End Sub

    Private Sub evthdl_KeyPress(ByVal sender As CCtlAry, ByVal ind As CCtlAry_EventArgs, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim wbEndchk As Boolean = False
        Dim wbflg As Boolean
        Dim wiIndex As Integer
        If Not Me.bProcessFlg Then
            Exit Sub
        End If
        wiIndex = ind.iIndex
        ' Only Enter and Tab are swallowed. Any other key goes to AddNewLine,
        ' so typing into the blank row creates its buffer row.
        If e.KeyChar = ControlChars.Cr Or e.KeyChar = ControlChars.Tab Then
            ' Enter and Tab are marked handled at every position. They only move the page when
            ' pressed on the last screen line, in the last column, on a valid line.
            wbEndchk = True
        End If
        If Not wbEndchk Then
            Me.AddNewLine(ind.iIndex)
            Exit Sub
        End If

        e.Handled = True
        If Not wiIndex >= Me.iLines - 1 Then
            Exit Sub
        End If
        If Not Me.oBuffer.ValidLine(wiIndex) Then
            Exit Sub
        End If
        If sender.sBaseName <> Me.oCol.ItemByIndex(Me.oCol.Count - 1).sBaseName Then
            Exit Sub
        End If

        wbflg = False
        Me.OnCheckLine(wiIndex, CIAry.enum_AlloErrMsg.Yes, wbflg)
        If wbflg Then
            Me.SetFocusLine(Me.iCurScreenLine)
            Me.OnGotLine(Me.iCurScreenLine)
        Else
            Me.WriteBuff()
            ' No step is taken while another page change is running.
            If Me.bPageChgFlg Then
                Exit Sub
            End If
            If Not Me.Disp(Me.iCurDspTopLine + 1, False) Then
                Exit Sub
            End If
            Me.SetFocusLine(Me.iLines - 1)
        End If
    End Sub

    Private Sub evthdl_KeyDown(ByVal sender As CCtlAry, ByVal ind As CCtlAry_EventArgs, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub
    Private Sub evthdl_Click(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
        ' Runs the full enter logic first, saving and changing rows, so the click reaches handlers
        ' with the row already current.
        Me.evthdl_Enter(sender, e)
        Me.OnClick(sender, e.iIndex)
    End Sub
    Private Sub evthdl_DoubleClick(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
        Me.evthdl_Enter(sender, e)
        Me.OnDoubleClick(e.iIndex)
    End Sub

    Private Sub evthdl_MouseWheel(ByVal sender As Object, ByVal e As CCtlAry_EventArgs, ByVal m As System.Windows.Forms.MouseEventArgs)
        ' Each wheel event moves the scroll bar by one row within 0 to Maximum. Setting Value
        ' raises ValueChanged, so the scroll handler does the checking and redrawing.
        If m.Delta > 0 Then
            If Me.oVscrBar.Value > 0 Then
                Me.oVscrBar.Value = Me.oVscrBar.Value - 1
            End If
        ElseIf m.Delta < 0 Then
            If Me.oVscrBar.Value < Me.oVscrBar.Maximum Then
                Me.oVscrBar.Value = Me.oVscrBar.Value + 1
            End If
        End If
    End Sub


    ''' <summary>明細に新規行作成する、クライアントから呼んでいけない</summary>
    ''' <param name="iIndex">新規行となる画面上の行位置</param>
    ''' <remarks></remarks>
    Protected Sub AddNewLine(ByVal iIndex As Integer)
        Dim wiBuffMax As Integer
        Dim win As Integer
        Dim wbflg As Boolean
        wiBuffMax = Me.oBuffer.getMaxBuff
        ' Only AddNewRow mode adds rows.
        If Me.eInputMode <> CIAry.enum_InputMode.AddNewRow Then
            Exit Sub
        End If

        ' win is the buffer index of the given screen line. A row is added only at or beyond the
        ' end of the buffer, while still below iMaxLLines - 1, and only when the line is valid and
        ' passes a silent check.
        win = Me.getLLine_ScnLine(iIndex)
        If win >= wiBuffMax _
        And win < Me.iMaxLLines - 1 Then
            If Me.oBuffer.ValidLine(iIndex) Then
                wbflg = False
                Me.OnCheckLine(iIndex, CIAry.enum_AlloErrMsg.No, wbflg)
                If wbflg Then
                    Exit Sub
                End If
                '画面の最終行でない時
                If iIndex < (Me.iLines - 1) Then
                    Me.VisibleLine(iIndex + 1, True)
                    Me.ClearLine(iIndex + 1)
                    Me.OnNewScnLine(iIndex + 1)
                End If
                If win < 0 Then
                    Me.oBuffer.RedimBuff(0)
                Else
                    Me.oBuffer.RedimBuff(win)
                End If
                ' The new row goes into the buffer and its DataTable together, row numbers or not.
                Me.oBuffer.addrow()
                If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
                    Me.oBuffer.item(Me.pC_sRowTitleColname, win) = Format((win + 1), "")
                    ' The row number is put into the label directly, because this line is already
                    ' on screen and is not redrawn here.
                    Me.oCol.Item(Me.pC_sRowTitleCtlName).Item(iIndex).sBufferValue = Me.oBuffer.item(Me.pC_sRowTitleColname, win)
                End If
                Me.OnNewBuffLine(win)
                Me.oVscrBar.Maximum = win + 1
            End If
        End If
    End Sub
    ''' <summary>画面行数の変更に応じて行を追加・削除する</summary>
    ''' <remarks></remarks>
    Public Sub ResetScnLine(ByRef iScnLine As Integer)
        Dim wi2 As Integer
        Dim wObj As CCtlAry
        ' The page size is set first, so it matches the new line count even when the count does
        ' not change.
        Me.oVscrBar.LargeChange = iScnLine
        If Me.iLines <> iScnLine Then
            ' Growing adds a line of the current line height to every column wrapper and clears
            ' each new line. Shrinking removes one line from every wrapper for each line dropped.
            If Me.iLines < iScnLine Then
                For wi2 = iLines To iScnLine - 1
                    For Each wObj In oCol
                        wObj.AddRow(Me.iLineHeight, Nothing)
                    Next
                    Me.ClearLine(wi2)
                Next
            Else
                For wi2 = iScnLine To Me.iLines - 1
                    For Each wObj In oCol
                        wObj.DelRow()
                    Next
                Next
            End If
        End If
        Me.iLines = iScnLine
    End Sub

    Public Function Reset() As Boolean
        Dim wi As Integer
        ' The current line, if any, gets its leave event before everything is wiped.
        If Me.iCurScreenLine >= 0 Then
            Me.OnLeaveLine(Me.iCurScreenLine)
        End If
        For wi = 0 To Me.iLines - 1
            Me.VisibleLine(wi, False)
            Me.ClearLine(wi)
        Next
        ' Leaves the object idle, with no current line or top line, so the next Disp starts from
        ' scratch.
        Me.Process(False)
        Me.iCurScreenLine = -1
        Me.iCurDspTopLine = -1
        Return True
    End Function

    Public Sub Clear()
        Me.Reset()
    End Sub
    Protected Sub VisibleLine(ByVal iLine As Integer, ByVal bFlg As Boolean)
        Dim wCtlAry As CCtlAry
        For Each wCtlAry In Me.oCol
            ' Each column also unlocks the line in the buffer, whether the line is being shown or
            ' hidden. Disp locks it again afterwards in Locked mode.
            CType(wCtlAry.Item(iLine), Control).Visible = bFlg
            Me.oBuffer.LockLine(iLine, False)
        Next
    End Sub

    Public Sub ClearLine(ByVal iLine As Integer)
        Dim wCtlAry As CCtlAry
        For Each wCtlAry In Me.oCol
            ' Only the control text is cleared; the buffer row behind the line is not touched.
            wCtlAry.Item(iLine).sBufferValue = ""
            If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
                CType(Me.oCol.Item(Me.pC_sRowTitleCtlName).oControls.Item(iLine), CLabel).BackColor = _
                                        System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            End If
        Next

    End Sub
    Public Sub Process(ByRef wFlg As Boolean)
        Me.bProcessFlg = wFlg

    End Sub

    Public Sub WriteBuff()
        Dim iBuffMax As Integer
        Dim wiCt As Integer
        ' Read-only areas never copy screen values back.
        If Me.eInputMode = CIAry.enum_InputMode.ReadOnly_enum Then
            Exit Sub
        End If

        iBuffMax = Me.oBuffer.getMaxBuff
        For wiCt = 0 To Me.iLines - 1
            If Me.iCurDspTopLine + wiCt > iBuffMax Then
                Exit For
            End If

            If wiCt = Me.iCurScreenLine Then
                Me.oBuffer.ScnToBuff(wiCt, Me.iCurDspTopLine + wiCt)
            End If
        Next
    End Sub
    ''' <summary>
    ''' V1.05以後CchkPointは使わない、OnGotLine、OnLeaveLineイベントで代用
    ''' </summary>
    ''' <param name="wToScnRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function ChangeRow(ByRef wToScnRow As Integer, Optional ByRef SetFocusFlg As Boolean = False) As Boolean
        Dim iBuffMax As Integer
        Dim wbChkFlg As Boolean
        If Not Me.bProcessFlg Then
            Return False
        End If
        ' With no current line yet, the target is just focused and announced, with no checks.
        If Me.iCurScreenLine >= 0 Then
            Me.OnLeaveLine(Me.iCurScreenLine)
        Else
            Me.SetFocusLine(wToScnRow)
            Me.OnGotLine(wToScnRow)
            Return True
        End If
        iBuffMax = Me.oBuffer.getMaxBuff
        ' A current line that is past the buffer or not valid is left without being checked.
        If iBuffMax < Me.iCurDspTopLine + Me.iCurScreenLine Then
            GoTo OnGotLine
        End If

        If Not Me.oBuffer.ValidLine(Me.iCurScreenLine) Then
            GoTo OnGotLine
        End If
        wbChkFlg = False
        ' The line being left is checked with messages, and a failed check keeps the user on that
        ' line.
        Me.OnCheckLine(Me.iCurScreenLine, CIAry.enum_AlloErrMsg.Yes, wbChkFlg)
        If wbChkFlg Then
            Me.SetFocusLine(Me.iCurScreenLine)
            Me.OnGotLine(Me.iCurScreenLine)
            Return False
        End If
OnGotLine:
        Me.OnGotLine(wToScnRow)
        ' With SetFocusFlg, focus is moved and pending messages are run so the form's check of the
        ' control being left happens now. If it finds an error, the move is refused before
        ' iCurScreenLine changes.
        If SetFocusFlg Then
            Me.SetFocusLine(wToScnRow)
            Application.DoEvents()
            If Me.oFrm.oESkip.IsError Then
                Return False
            End If
        End If
        Me.iCurScreenLine = wToScnRow
        Return True
    End Function

    Protected Sub SetFocusLine(ByVal iLine As Integer)
        ' Focus goes to the first data column; index 1 skips the row-number column when one was
        ' made.
        If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
            Me.oCol.Item(Me.oColnum.Item(1)).Item(iLine).Focus()
        Else
            Me.oCol.Item(Me.oColnum.Item(0)).Item(iLine).Focus()
        End If
    End Sub


    Public Function getLLine_ScnCurLine() As Integer
        ' Buffer index of the current row. It is -2 while both top and current line are still -1.
        Return Me.iCurDspTopLine + Me.iCurScreenLine
    End Function
    Public Function getLLine_ScnTopLine() As Integer

        Return Me.iCurDspTopLine
    End Function


    Public Function getLLine_ScnLine(ByRef iLine As Integer) As Integer
        ' Screen line to buffer index; no range check is made.
        Return Me.iCurDspTopLine + iLine

    End Function

    ''' <summary>
    ''' Buffer index to screen line, or -1 when off the current page. Example: with top 10 and 5
    ''' lines, 12 gives 2, and both 9 and 15 give -1.
    ''' </summary>
    Public Function getScnLine_LLine(ByRef lLine As Integer) As Integer
        Dim wiMin As Integer
        Dim wiMax As Integer
        wiMin = Me.iCurDspTopLine
        wiMax = Me.iCurDspTopLine + Me.iLines
        If lLine < wiMin Or lLine >= wiMax Then
            Return -1
        End If
        Return lLine - Me.iCurDspTopLine
    End Function


    Public Function getScnLine_ScnCurLine() As Integer
        Return Me.iCurScreenLine

    End Function
    Protected Sub VScrbar_SetVisible()
        Dim wIMaxBuff As Integer = Me.oBuffer.getMaxBuff
        ' The bar is hidden while processing is off.
        If Not Me.bProcessFlg Then
            Me.oVscrBar.Visible = False
            Exit Sub
        End If

        ' Hidden when every row, plus one spare line, fits on the screen. Example: with 10 lines,
        ' a getMaxBuff of 8 gives 9 < 10, so it is hidden; 9 gives 10, so it is shown.
        If wIMaxBuff + 1 < Me.iLines Then
            Me.oVscrBar.Visible = False
        Else
            Me.oVscrBar.Visible = True

        End If
    End Sub

    Public Function Disp(ByVal wToScnTop As Integer, Optional ByVal wi_bNoChangeRow As Boolean = True) As Boolean
        Dim iBuffMax As Integer
        Dim wiloop As Integer
        Dim wbFlg As Boolean
        Dim wi As Integer
        Dim wiFixedBuffer As Integer
        Dim wiNextRow As Integer
        Dim wret As Boolean
        If Not Me.bProcessFlg Then
            Exit Function
        End If
        Me.bPageChgFlg = True
        iBuffMax = Me.oBuffer.getMaxBuff
        ' wi ends up as the last buffer row that ValidBuff accepts, or -1 when there is none.
        ' Trailing rows that are not valid are then treated as past the data.
        For wi = iBuffMax - 1 To 0 Step -1
            If Me.oBuffer.ValidBuff(wi) Then
                Exit For
            End If
        Next wi
        Me.VScrbar_SetVisible()
        wbFlg = False
        wiFixedBuffer = 0
        If wi < 0 Then
            'バッファが無い場合、明細すべてを表示しない
            wbFlg = True
            Me.iCurDspTopLine = wToScnTop
            For wiloop = 0 To Me.iLines - 1


                Me.ClearLine(wiloop)
                Me.VisibleLine(wiloop, False)
            Next
        End If

        Me.oFrm.SuspendLayout()

        If wi >= 0 Then
            ' With no fixed record count, the bar is sized so its top can reach the last row. In
            ' AddNewRow mode, with LargeChange at iLines, a maximum of wi + iLines - 1 puts the
            ' top's largest value at wi. Example: wi 20 and 10 lines give a maximum of 29, so the
            ' top can reach 20. In other modes the maximum is wi itself.
            If Me.iMaxRecordCnt = -1 Then
                If Me.eInputMode = CIAry.enum_InputMode.AddNewRow Then
                    'VScrollbar.EndPageを＝largechangeにしたからマックスは1増やないといけない
                    If Me.oVscrBar.Maximum <> wi + Me.oVscrBar.LargeChange - 1 Then
                        Me.oVscrBar.Maximum = wi + Me.iLines - 1
                        Me.oVscrBar.LargeChange = Me.iLines
                    End If
                Else
                    If Me.oVscrBar.Maximum <> wi Then
                        Me.oVscrBar.Maximum = wi
                        Me.oVscrBar.LargeChange = Me.iLines
                    End If
                End If
            End If

            If wToScnTop < 0 Then
                '簡単な処理:表示データそのものが無い場合、何で明細受取られても表示は出来ないの
                Me.bPageChgFlg = False
                Return False
            End If

            ' If the current line would fall past the last valid row once the page is redrawn,
            ' focus first moves to that row's screen line.
            If wi_bNoChangeRow And wToScnTop + Me.iCurScreenLine > wi Then
                Me.SetFocusLine(wi - wToScnTop)
            End If
            Me.iCurDspTopLine = wToScnTop

            '表示行数分明細に画面表示する
            For wiloop = 0 To Me.iLines - 1

                ' Lines past the last valid row are cleared and hidden, and the first of them is
                ' remembered as the place for an entry line. The other lines are filled from the
                ' buffer and shown.
                If wToScnTop + wiloop > wi Then
                    '表示行がバッファの行数を超えた
                    If Not wbFlg Then
                        wiFixedBuffer = wiloop
                    End If
                    wbFlg = True
                    Me.ClearLine(wiloop)
                    Me.VisibleLine(wiloop, False)
                Else
                    'バッファのデータを画面表示する
                    Me.oBuffer.BuffToScn(wiloop, wToScnTop + wiloop)
                    Me.VisibleLine(wiloop, True)
                    If Me.eInputMode = CIAry.enum_InputMode.Locked Then
                        Me.oBuffer.LockLine(wiloop, True)
                    End If
                    ' The row-number cell shows whether the row is marked for deletion, except
                    ' when the buffer does not update at all.
                    If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
                        If Me.oBuffer.eUpdateMode <> CIForm.enum_UpdateMode.NoUpdate Then
                            If Me.oBuffer.GetDeleteFlg(wToScnTop + wiloop) Then
                                CType(Me.oCol.Item(Me.pC_sRowTitleCtlName).oControls.Item(wiloop), CLabel).BackColor = _
                                        System.Drawing.Color.FromKnownColor(Me.pC_oDellineBackColor)
                            Else
                                CType(Me.oCol.Item(Me.pC_sRowTitleCtlName).oControls.Item(wiloop), CLabel).BackColor = _
                                        System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                            End If
                        End If

                    End If

                End If

            Next
            ' The bar is moved with processing off so ValueChanged does not start another Disp.
            Me.bProcessFlg = False
            Me.oVscrBar.Value = wToScnTop
            Me.bProcessFlg = True
        End If
        Me.oFrm.ResumeLayout()
        If Me.eInputMode = CIAry.enum_InputMode.AddNewRow Then
            If wbFlg = True Then
                wiNextRow = Me.getLLine_ScnLine(wiFixedBuffer)
                If wiNextRow <= Me.iMaxLLines - 1 Then
                    Me.ClearLine(wiFixedBuffer)
                    Me.VisibleLine(wiFixedBuffer, True)
                    Me.OnNewScnLine(wiFixedBuffer)
                End If
            End If
            Me.VScrbar_SetVisible()
        End If

        ' If the current line is now past the data, the selection moves to the last row with a
        ' full ChangeRow, checks included. A refused move makes Disp return False.
        If wi_bNoChangeRow And wi >= 0 Then
            If wToScnTop + Me.iCurScreenLine > wi Then
                wret = Me.ChangeRow(wi - wToScnTop, True)
                If Not wret Then
                    Me.bPageChgFlg = False
                    Return False
                End If
            End If
        End If

        If Me.iCurScreenLine < 0 Then
            Me.iCurScreenLine = 0
            Me.SetFocusLine(0)
            Me.OnGotLine(0)
        Else
            Me.SetFocusLine(Me.iCurScreenLine)
        End If
        Me.bPageChgFlg = False
        Return True
    End Function

    ''' <summary>[明細表示行変更関数]</summary>
    ''' <param name="wloffset">whAddressOffset As Integer</param>
    ''' <returns>True False</returns>
    ''' <remarks>データが足りない場合、行変更しない</remarks>
    Public Function MovePage(ByRef wloffset As Integer) As Boolean
        ' wloffset is a number of rows to move the top line by, forward or back.
        Dim wIMaxbuff As Integer
        Dim wiOffset As Integer
        Dim wbRet As Boolean
        Dim wbflg As Boolean
        If Not Me.bProcessFlg Then
            Return False
        End If
        If Me.bPageChgFlg Then
            Return False
        End If
        Me.WriteBuff()

        wIMaxbuff = Me.oBuffer.getMaxBuff

        ' The current line is saved and, when it lies inside the buffer, checked with messages
        ' before the page moves.
        If wIMaxbuff >= Me.iCurDspTopLine + Me.iCurScreenLine Then
            wbflg = False

            Me.OnCheckLine(Me.iCurScreenLine, CIAry.enum_AlloErrMsg.Yes, wbflg)
            If wbflg Then
                Me.SetFocusLine(Me.iCurScreenLine)
                Me.OnGotLine(Me.iCurScreenLine)
                Return False
            End If
        End If

        wiOffset = Me.iCurDspTopLine + wloffset
        ' Example: top 20 and an offset of -30 give -10, which is clamped to 0. If the top is
        ' already 0, a move back is refused. A top past the buffer's end is also refused.
        If wiOffset < 0 Then
            If Me.iCurDspTopLine = 0 Then
                Return False
            End If
            wiOffset = 0
        End If
        If wIMaxbuff < wiOffset Then
            Return False
        End If

        wbRet = Me.Disp(wiOffset)
        If Not wbRet Then
            Return False
        End If
        Return True
    End Function


    Protected Sub evthdl_VscrollBarChange(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wbx As Boolean
        Dim wiScrIndex As Integer
        Dim wiCur As Integer
        ' Skips changes made by code, which always turn processing off first.
        If Not Me.bProcessFlg Then
            Exit Sub
        End If
        Me.WriteBuff()

        Try


            'チェックポイントはー１なら、まだアナウンスしない
            '
            If Me.iCurScreenLine < 0 Then
                If Me.iCurDspTopLine >= 0 Then
                    '値を元に戻す
                    Me.bProcessFlg = False
                    Me.oVscrBar.Value = Me.iCurDspTopLine
                    Me.bProcessFlg = True
                End If
                Exit Sub

            End If

            wiScrIndex = Me.iCurScreenLine
            wiCur = Me.iCurScreenLine

            ' In editable modes the form's checks are forced by focusing the check control with
            ' bForceCheckFlg set and running pending messages with processing off. An error, or a
            ' failed check of the current line, puts the bar back and keeps the user in place.
            If Me.eInputMode <> CIAry.enum_InputMode.ReadOnly_enum Then
                Me.oFrm.oESkip.bForceCheckFlg = True
                Me.oCheckCtl.Focus()
                Me.bProcessFlg = False
                Application.DoEvents()
                Me.bProcessFlg = True
                Me.oFrm.oESkip.bForceCheckFlg = False
                If Me.oFrm.oESkip.IsError Then
                    '値を元に戻す
                    Me.bProcessFlg = False
                    Me.oVscrBar.Value = Me.iCurDspTopLine
                    Me.bProcessFlg = True
                    Exit Sub
                End If

                If Me.oBuffer.getMaxBuff >= Me.iCurDspTopLine + Me.iCurScreenLine Then
                    wbx = Me.oBuffer.ValidLine(Me.iCurScreenLine)
                    If wbx Then
                        wbx = False
                        Me.OnCheckLine(Me.iCurScreenLine, CIAry.enum_AlloErrMsg.Yes, wbx)
                        If wbx Then
                            Me.SetFocusLine(Me.iCurScreenLine)
                            Me.OnGotLine(Me.iCurScreenLine)
                            Me.bProcessFlg = False
                            Me.oVscrBar.Value = Me.iCurDspTopLine
                            Me.bProcessFlg = True
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' Nothing to redraw when the bar already matches the top line.
            If Me.iCurDspTopLine = Me.oVscrBar.Value Then
                Exit Sub
            End If
            If Me.bPageChgFlg Then
                Me.bProcessFlg = False
                Me.oVscrBar.Value = Me.iCurDspTopLine
                Me.bProcessFlg = True
                Exit Sub
            End If
            ' If Disp could not show the page the bar asks for, the bar is put back to wherever
            ' Disp left the top.
            Me.Disp(Me.oVscrBar.Value)
            If Me.iCurDspTopLine <> Me.oVscrBar.Value Then
                Me.bProcessFlg = False
                Me.oVscrBar.Value = Me.iCurDspTopLine
                Me.bProcessFlg = True
                Exit Sub
            End If
            ' When Disp did not change the current line, that line is focused again and announced,
            ' as it had lost focus to the check control.
            If wiCur = Me.iCurScreenLine Then
                Me.iCurScreenLine = wiScrIndex
                Me.SetFocusLine(Me.iCurScreenLine)
                Me.OnGotLine(Me.iCurScreenLine)
            End If

        Catch ex As Exception

        Finally

        End Try
    End Sub
    Public Sub Delete()
        Dim iBuffMax As Integer
        Dim bx As Boolean
        If Not Me.bProcessFlg Then
            Exit Sub
        End If

        Me.WriteBuff()
        ' In BufferDelete mode the current row leaves the buffer. In the other mode, DeleteMark's
        ' result sets the row-number cell's colour: coloured when it returns True, normal when it
        ' returns False.
        If Me.oBuffer.eDeleteMode = CBufferAry.enum_DelteMode.BufferDelete Then
            iBuffMax = Me.oBuffer.getMaxBuff
            ' A current line at or past the buffer's end has no row to delete.
            If Me.iCurScreenLine + Me.iCurDspTopLine >= iBuffMax Then
                Exit Sub
            End If

            Me.OnDeleteData(Me.getLLine_ScnCurLine)
            Me.oBuffer.DeleteData(Me.getLLine_ScnCurLine)
            ' The rows below move up: they are numbered again and the page is shown again.
            If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
                For wi As Integer = 0 To Me.oBuffer.getMaxBuff - 1
                    Me.oBuffer.item(Me.pC_iRowTitleColID, wi) = wi + 1
                Next
            End If
            Me.ReDisp()
        Else
            Me.OnDeleteLineMark(Me.iCurScreenLine)

            bx = Me.oBuffer.DeleteMark(Me.getLLine_ScnCurLine)
            If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
                If bx Then
                    CType(Me.oCol.Item(Me.pC_sRowTitleCtlName).oControls.Item(Me.getScnLine_ScnCurLine), CLabel).BackColor = _
                             System.Drawing.Color.FromKnownColor(Me.pC_oDellineBackColor)
                Else
                    CType(Me.oCol.Item(Me.pC_sRowTitleCtlName).oControls.Item(Me.getScnLine_ScnCurLine), CLabel).BackColor = _
                             System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
                End If
            End If
        End If
    End Sub

    Public Sub setMaxCount(ByRef w_lMaxRecord As Integer)

        ' Fixes the bar's maximum; Disp leaves it alone while iMaxRecordCnt is anything other than
        ' -1.
        Me.oVscrBar.Maximum = w_lMaxRecord
        Me.iMaxRecordCnt = w_lMaxRecord
    End Sub
    ''' <summary>データの重複チェック</summary>
    ''' <returns>True:重複なし,False:重複あり</returns>
    Public Function Check() As Boolean
        Dim wbx As Boolean


        Me.WriteBuff()

        ' Without a current line nothing has been entered, and the check fails.
        If Me.iCurScreenLine < 0 Then
            Return False
        End If

        ' Same forced check as in the scroll handler. Focus moves to the check control so the form
        ' checks the control being left, and any error stops here.
        Me.oFrm.oESkip.bForceCheckFlg = True
        Me.oCheckCtl.Focus()
        Application.DoEvents()
        Me.oFrm.oESkip.bForceCheckFlg = False
        If Me.oFrm.oESkip.IsError Then
            Return False
        End If

        If Me.oBuffer.getMaxBuff >= Me.iCurDspTopLine + Me.iCurScreenLine Then
            wbx = Me.oBuffer.ValidLine(Me.iCurScreenLine)
            If wbx Then
                wbx = False
                Me.OnCheckLine(Me.iCurScreenLine, CIAry.enum_AlloErrMsg.Yes, wbx)
                If wbx Then
                    Me.SetFocusLine(Me.iCurScreenLine)
                    Me.OnGotLine(Me.iCurScreenLine)
                    Return False
                End If
            End If
        End If
        Dim wi As Integer
        ' From the last row up, so deleting a row does not move the ones still to be looked at.
        For wi = Me.oBuffer.getMaxBuff - 1 To 0 Step -1
            If Not Me.oBuffer.ValidBuff(wi) Then
                Me.oBuffer.DeleteData(wi)
            End If
        Next wi
        ' Rows left after removing those ValidBuff rejects are checked for duplicates by the
        ' buffer, and on failure the queued message is shown.
        If Not Me.oBuffer.DuplicateCheck Then
            CMsg.DispMsg()
            Return False
        End If
        Return True
    End Function
    ''' <summary>同じ画面を再度表示するために</summary>
    Public Function ReDisp() As Boolean
        ' Redraws from the same top line, letting Disp move the selection if the current line no
        ' longer has data.
        Me.Disp(Me.iCurDspTopLine, True)
    End Function
#Region "Buffer_"

    ''' <summary>
    ''' Buffer events are re-raised with this object as sender, so forms only need handlers on this
    ''' class.
    ''' </summary>
    Private Sub p_oBuffer_evt_BufferAry_BuffToScn(ByVal sender As CBufferAry, ByVal iBLine As Integer, ByVal iSLine As Integer) Handles p_oBuffer.evt_BuffToScn
        Me.OnBuffToScn(iBLine, iSLine)
    End Sub

    Private Sub p_oBuffer_evt_BufferAry_getBuffFromDB(ByVal sender As CBufferAry, ByVal iBLine As Integer) Handles p_oBuffer.evt_GetBuffFromDB
        Me.OnGetBuffFromDB(iBLine)
    End Sub

    Private Sub p_oBuffer_evt_BufferAry_ScnToBuff(ByVal sender As CBufferAry, ByVal iBLine As Integer, ByVal iSLine As Integer) Handles p_oBuffer.evt_ScnToBuff
        Me.OnScnToBuff(iBLine, iSLine)
    End Sub


    Private Sub p_oBuffer_evt_BufferAry_ValidBuff(ByVal sender As CBufferAry, ByVal iBLine As Integer, ByRef bValidFlg As Boolean) Handles p_oBuffer.evt_ValidBuff
        Me.OnValidBuff(iBLine, bValidFlg)
    End Sub
    Private Sub p_oBuffer_evt_BufferAry_ValidLine(ByVal sender As CBufferAry, ByVal iSLine As Integer, ByRef bValidFlg As Boolean) Handles p_oBuffer.evt_ValidLine
        Me.OnValidLine(iSLine, bValidFlg)
    End Sub
#End Region
    Public Sub Read(ByVal wsSql As String)
        Dim wi As Integer
        ' Replaces the buffer contents with the query result and numbers the rows from 1 through
        ' the row-number column's ID. Nothing is drawn until Disp or ReDisp runs, and Disp needs
        ' processing on.
        Me.oBuffer.clear()
        Me.oBuffer.Read(wsSql)
        If Me.eMakeRowTitle = CIAry.enum_MakeRowTitle.Yes Then
            For wi = 0 To Me.oBuffer.getMaxBuff - 1
                Me.oBuffer.item(Me.pC_iRowTitleColID, wi) = wi + 1

            Next
        End If
    End Sub
    Public Function Update() As Boolean
        ' Saving only goes ahead after Check has passed, so rows ValidBuff rejects are already
        ' gone and duplicates have been refused.
        If Not Me.Check() Then
            Return False
        End If
        Return Me.oBuffer.Update()
    End Function
    ReadOnly Property Count() As Integer
        Get
            ' The buffer's own row count is passed on.
            Return Me.oBuffer.iRowCnt
        End Get
    End Property
    ReadOnly Property eRowState(ByVal iIndex As Integer) As DataRowState
        Get
            ' iIndex is a buffer row index, passed straight to the buffer.
            Return Me.oBuffer.eRowState(iIndex)
        End Get
    End Property
End Class
