'簡易版コンボボックス
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.ComboBox))> _
Public Class CComboBox
    Inherits System.Windows.Forms.ComboBox
    Implements IBaseCtl_Attribute
    Implements IBaseCtl
    Implements IBaseCtl_Lock
    Implements IBaseCtl_Movefocusnext
    Implements IBaseCtl_KeypressCtrl
    Implements ICloneable
    Implements IBaseCtl_Format
    'Enum宣言 *******************************************
    Public Enum enum_WithCDflg
        Yes
        No
    End Enum
    ''' <summary>
    ''' Chooses whether SetList puts an empty entry first, so that index 0 stands for "no choice"
    ''' with code "".
    ''' </summary>
    Public Enum enum_WithSPLine
        Yes
        No
    End Enum

    ''' <summary>
    ''' Chooses what sBufferValue reads and writes: the code of the selected item through GetCode
    ''' and SelectCD (Code), or the raw Text (Text).
    ''' </summary>
    Public Enum enum_ValueType
        Code '格納される値がコード
        Text
    End Enum

    'Member宣言 **************************************************
    Private p_sTabIndex As String
    Private p_sBaseName As Str
    Private p_eType As enum_CBaseCtl_StrType
    ''' <summary>
    ''' Holds the last text accepted by CheckOK. PreCheck compares Text with it, so an unchanged
    ''' value is not checked again. CheckErr, the skip path and a blank Text reset it to "".
    ''' </summary>
    Private p_sCode As Str
    Private p_oAtr As CBaseCtl_CtlAttribute
    Private p_oNextCtl As System.Windows.Forms.Control
    ''' <summary>
    ''' Chooses whether AddItem shows an entry as "code:name" (Yes) or as the name alone (No).
    ''' </summary>
    Private p_oItem() As CCmbItem
    Private p_oCheck As CCheck

        'Property 定義
    Private p_eValueType As enum_ValueType = enum_ValueType.Code
    Public Property eValueType() As enum_ValueType
        Get
            Return p_eValueType
        End Get
        Set(ByVal value As enum_ValueType)
            p_eValueType = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property sTabIndex() As String Implements IBaseCtl_Movefocusnext.sTabIndex
        Get
            Return p_sTabIndex
        End Get
        Set(ByVal Value As String)
            p_sTabIndex = Value
        End Set
    End Property

    Public Declare Function GetTickCount Lib "kernel32" () As Long
    '    Check　入力時チェック関数
    <System.ComponentModel.Browsable(False)> _
    Public Function Check() As Boolean Implements IBaseCtl_KeypressCtrl.Check
        Dim e As New System.ComponentModel.CancelEventArgs()
        e.Cancel = False
        Me.OnValidating(e)
        If e.Cancel Then
            Return False
        End If
        Return True
    End Function

    '    Enabled
    Shadows Property Enabled() As Boolean Implements IBaseCtl.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property

    '    iMaxLength
    Public Property iMaxLength() As Integer Implements IBaseCtl_KeypressCtrl.iMaxLength
        Get
            Return MaxLength
        End Get
        Set(ByVal Value As Integer)
            MaxLength = Value
        End Set
    End Property

    '    sCode　プロパティ
    <System.ComponentModel.Browsable(False)> _
    Public Property sCode() As String
        Get
            Return p_sCode
        End Get
        Set(ByVal Value As String)
            p_sCode = Value
        End Set
    End Property

    '        Atributeプロパティ
    Protected Property oAttribute() As CBaseCtl_CtlAttribute Implements IBaseCtl_Attribute.oAttribute
        Get
            Return p_oAtr
        End Get
        Set(ByVal Value As CBaseCtl_CtlAttribute)
            p_oAtr = Value
        End Set
    End Property

    '        eTypeプロパティ
    Public Property eType() As enum_CBaseCtl_StrType Implements IBaseCtl_KeypressCtrl.eType
        Get
            Return p_eType
        End Get
        Set(ByVal Value As enum_CBaseCtl_StrType)
            p_eType = Value
        End Set
    End Property

    '    ベース名
    <System.ComponentModel.Browsable(False)> _
    Public Property sBaseName() As Str Implements IBaseCtl.sBaseName
        Get
            Return p_sBaseName
        End Get
        Set(ByVal Value As Str)
            p_sBaseName = Value
        End Set
    End Property

    '    TabIndexプロパティ
    <System.ComponentModel.Browsable(False)> _
    Public Property iTabIndex() As Integer
        Get
            Return TabIndex
        End Get
        Set(ByVal Value As Integer)
            TabIndex = Value
        End Set
    End Property

    '        iGroupプロパティ
    Public Property iGroup() As Integer Implements IBaseCtl_Movefocusnext.iGroup
        Get
            ' The group number is kept in the attribute object, which the constructor creates, so
            ' this is usable right after New.
            Return oAttribute.iGroup
        End Get
        Set(ByVal Value As Integer)
            oAttribute.iGroup = Value
        End Set
    End Property

    '        oNextCtlコントロール
    <System.ComponentModel.Browsable(False)> _
    Public Property oNextCtl() As System.Windows.Forms.Control Implements IBaseCtl_Movefocusnext.oNextCtl
        Get
            Return p_oNextCtl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            p_oNextCtl = Value
        End Set
    End Property

    Public Shadows Property Text As String Implements IBaseCtl_KeypressCtrl.Text
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public WriteOnly Property Lock As Boolean Implements IBaseCtl_Lock.Lock
        Set(ByVal bLock As Boolean)
            ' Locking disables the box and switches to the system control colors. Unlocking
            ' restores the colors stored in oAttribute, so those must hold real colors before Lock
            ' is set to False.
            If bLock Then
                With Me
                    .Enabled = False
                    .ForeColor = System.Drawing.SystemColors.ControlText
                    .BackColor = System.Drawing.SystemColors.Control
                End With
            Else
                With Me
                    .Enabled = True
                    .ForeColor = .oAttribute.oOrgFColor
                    .BackColor = .oAttribute.oOrgBColor
                End With
            End If
        End Set
    End Property

    ' 選択されたテキストの長さを取得します。 
    Public Shadows ReadOnly Property SelectionLength() As Integer Implements IBaseCtl_KeypressCtrl.SelectionLength
        Get
            Return MyBase.SelectionLength
        End Get
    End Property
    ' テキスト ボックスで選択されたテキストの開始位置
    '    を取得します。
    Public Shadows ReadOnly Property SelectionStart() As Integer Implements IBaseCtl_KeypressCtrl.SelectionStart
        Get
            Return MyBase.SelectionStart
        End Get
    End Property

    'アイテム（プロパティ）
    Protected Property oItem() As CCmbItem()
        Get
            Return p_oItem
        End Get
        Set(ByVal value As CCmbItem())
            p_oItem = value
        End Set
    End Property
    ''' <summary>
    ''' The code/name pair behind one visible entry. The displayed string is built from it in
    ''' AddItem.
    ''' </summary>
    Protected Class CCmbItem
        Implements ICloneable

        Public code As String
        Public name As String

        Public Function Clone() As Object Implements System.ICloneable.Clone

            Dim oRet As New CCmbItem()
            oRet.code = Me.code
            oRet.name = Me.name

            Return oRet
        End Function

    End Class

    '    sBufferValue
    <System.ComponentModel.Browsable(False)> _
    Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
        Get
            ' In Code mode, reading gives "" when nothing is selected, and writing selects the
            ' first item whose code matches, or deselects when none matches. In Text mode, reading
            ' and writing go straight to Text.
            If eValueType = enum_ValueType.Code Then
                Return GetCode()
            Else
                Return Text
            End If
        End Get
        Set(ByVal Value As Str)
            If eValueType = enum_ValueType.Code Then
                SelectCD(Value)
            Else
                Me.Text = Value
            End If
        End Set
    End Property

    Public Shadows Property Visible() As Boolean Implements IBaseCtl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property oCheck() As CCheck Implements IBaseCtl_KeypressCtrl.oCheck
        Get
            Return p_oCheck
        End Get
        Set(ByVal Value As CCheck)
            p_oCheck = Value
        End Set
    End Property

    Public Property oFormatting() As String
        Get
            Return oAttribute.sFormatting
        End Get
        Set(ByVal Value As String)
            oAttribute.sFormatting = Value
        End Set
    End Property

    Public Property sInputChars() As String
        Get
            Return oAttribute.sInputChars
        End Get
        Set(ByVal Value As String)
            oAttribute.sInputChars = Value
        End Set
    End Property

    Public Sub New()
        p_eType = enum_CBaseCtl_StrType.All
        ' The attribute object is created here so that iGroup, oFormatting, sInputChars and Lock
        ' can reach it without a Nothing check.
        p_oAtr = New CBaseCtl_CtlAttribute()
        p_sCode = New Str()
        p_sBaseName = New Str()
        Items.Clear()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnEnter
        MyBase.OnEnter(e)

        ' Only the editable styles are prepared. MaxLength is taken again from the attribute. For
        ' Num and Date types, RmSym is applied to the text. A numeric Num value in a box that has
        ' a formatting string is rewritten through S2Dbl, so the user edits the raw value. OnLeave
        ' formats it again.
        If Me.DropDownStyle = ComboBoxStyle.DropDown Or Me.DropDownStyle = ComboBoxStyle.Simple Then
            'テキスト選択時セットアップ
            MaxLength = Me.oAttribute.iMaxLength
            Dim osStr As New Str(Text)
            If Me.eType = enum_CBaseCtl_StrType.Num Or Me.eType = enum_CBaseCtl_StrType.Date_enum Then
                osStr.RmSym()
            End If
            Dim dCtlData As Double
            If Not osStr.IsSP Then
                ' All three conditions must hold: the text parses as a Double, a formatting string
                ' is set, and the type is Num. Date text only gets RmSym.
                If Double.TryParse(osStr.Val, dCtlData) And Not oAttribute.sFormatting.IsSP And Me.eType = enum_CBaseCtl_StrType.Num Then
                    'フォーマット有りのコントロールでテキストが数値の場合
                    osStr = Trim(osStr.S2Dbl)
                End If
            End If
            Text = osStr
            Me.Select()
        End If

        '初期フォーカス用プロパティにて設定しておく
        Dim o As System.Windows.Forms.Form = Me.FindForm

        ' The form records this box as its last entered control only when it is a CForm; any other
        ' host form is ignored.
        If TypeOf o Is CForm Then
            CType(o, CForm).oLastCtl = Me
        End If
    End Sub
    '    Leave
    '         フォーマットの処理を実行
    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnLeave
        ' Formatting runs before the base Leave handlers, so those handlers already see the
        ' formatted text.
        Me.Formating()
        MyBase.OnLeave(e)           'イベントハンドラの呼び出し
    End Sub

    '    Clear
    '        テキストをクリア
    Public Sub Clear() Implements IBaseCtl.Clear
        Text = ""
        ' Resetting sCode means the next non-blank text is never taken as "unchanged" by PreCheck.
        sCode = ""
        MyBase.SelectedIndex = -1
    End Sub

    '    ClearItems
    '        アイテムの削除
    Public Sub ClearItems()
        ' Both lists are emptied together. The next AddItem therefore starts again at index 0 and
        ' stays aligned with Items.
        Items.Clear()
        p_oItem = Nothing
    End Sub

    '設定なしのinit　TextOnlyCtl用　表示属性設定
    Public Sub Init() Implements IBaseCtl.Init
        CForm.setAttribute(Me, Me.oAttribute)
        ' An editable DropDown box switches to Text mode, so sBufferValue reports what was typed.
        ' DropDownList and Simple boxes keep their current mode, Code by default.
        If DropDownStyle = ComboBoxStyle.DropDown Then
            eValueType = enum_ValueType.Text
        End If
    End Sub
    '入力チェック可変用　関数
    Public Sub Init(ByVal wi_oCheck As CCheck)
        Init()
        Me.oCheck = wi_oCheck
    End Sub

    '    　sql直接入力
    Public Sub Init(ByVal sSQL As String)
        Init(New CCheck(Me, sSQL, "コードが無効です。", Nothing))
    End Sub

        Public Sub Init(ByVal wi_delCheckFunc As del_CCheck_CheckFunc)
            Init(New CCheck(Me, wi_delCheckFunc, "コードが無効です。", Nothing))
        End Sub

    '    setList：sqlを直接引数　リスト設定
    Public Sub SetList(ByVal SQL As String _
             , Optional ByVal eWithCDFlg As enum_WithCDflg = enum_WithCDflg.No _
             , Optional ByVal weWithSPLine As enum_WithSPLine = enum_WithSPLine.Yes)
        ' Rows are read from a cursor named "CBASECTL". With one column, only the name is filled
        ' (from "名称" if present, else column 0) and the code stays "". With two columns, the code
        ' comes from "コード" or column 0, and the name from "名称" or column 1. More columns end the
        ' load at that row.
        Dim sCurNm As New Str("CBASECTL")
        Dim wsCd As String, wsName As String, iCol As Integer
        Call CApp.DB.OpenCur(SQL, sCurNm)
        ClearItems()
        ' The optional empty entry is added before any fetch, so it is present even when the query
        ' returns no rows.
        If weWithSPLine = enum_WithSPLine.Yes Then AddItem("", "", eWithCDFlg)
        If Not CApp.DB.Fetch(sCurNm) Then Exit Sub

        Do
            wsCd = ""
            wsName = ""
            iCol = CApp.DB.ColsCount
            If iCol = 1 Then
                If CApp.DB.ColsContainsColumn("名称") Then
                    wsName = CApp.DB("名称")
                Else
                    wsName = CApp.DB(0)
                End If
            ElseIf iCol = 2 Then
                If CApp.DB.ColsContainsColumn("コード") Then
                    wsCd = CApp.DB("コード")
                Else
                    wsCd = CApp.DB(0)
                End If
                If CApp.DB.ColsContainsColumn("名称") Then
                    wsName = CApp.DB("名称")
                Else
                    wsName = CApp.DB(1)
                End If
            Else
                Exit Sub
            End If
            ' Example: the row ("01","Tokyo") with eWithCDFlg Yes is shown as "01:Tokyo" and
            ' stored as code "01", name "Tokyo".
            AddItem(wsCd, wsName, eWithCDFlg)
        Loop While CApp.DB.Fetch(sCurNm)

        CApp.DB.CloseCur(sCurNm)
    End Sub

    Public Sub AddItem(ByVal wi_sCode As String, ByVal wi_sName As String _
        , Optional ByRef wi_eWithCdFlg As enum_WithCDflg = enum_WithCDflg.No)
        Dim li_Idx As Integer

        ' On the first call the array gets one slot at index 0. Later calls take UBound + 1, and
        ' ReDim Preserve grows the array by one while keeping the earlier items.
        If IsNothing(p_oItem) Then
            li_Idx = 0
            ReDim p_oItem(0)
        Else
            li_Idx = UBound(p_oItem) + 1
        End If
        ReDim Preserve p_oItem(li_Idx)

        p_oItem(li_Idx) = New CCmbItem()
        p_oItem(li_Idx).code = wi_sCode
        p_oItem(li_Idx).name = wi_sName

        ' The blank entry stays blank, so IsSP sees it as no choice.
        If wi_eWithCdFlg = enum_WithCDflg.Yes AndAlso Not Str.IsSP(wi_sCode & wi_sName) Then
            MyBase.Items.Add(wi_sCode & ":" & wi_sName)
        Else
            MyBase.Items.Add(wi_sName)
        End If

    End Sub

    ''' <summary>
    ''' The search is linear from index 0, and the first match wins; duplicate codes therefore
    ''' always select the earliest one. SelectedIndex is reset to -1 first, so a failed search
    ''' leaves nothing selected.
    ''' </summary>
    Public Function SelectCD(ByRef wi_CD As String) As Boolean
        Dim oStrCd As New Str(wi_CD) _
            , oStrInnerCd As Str _
            , lb_rtn As Boolean = False
        ' A blank code deselects and reports False without looking at the items.
        If oStrCd.IsSP() Then
            MyBase.SelectedIndex = -1
            Return False
        End If
        ' With no item list loaded, the code is written into Text as it is, and the result is
        ' False.
        If IsNothing(p_oItem) Then
            Me.Text = wi_CD
            Return False
        End If
        MyBase.SelectedIndex = -1
        lb_rtn = False
        For i As Integer = 0 To p_oItem.Length - 1
            If IsNothing(p_oItem(i)) Then Continue For
            oStrInnerCd = New Str(p_oItem(i).code)
            ' An item matches when its code equals the given code; with codes "010" and "01" in that
            ' order, "01" selects "01".
            If oStrInnerCd.Val = oStrCd.Val Then
                MyBase.SelectedIndex = i
                lb_rtn = True
                Exit For
            End If
        Next

        Return lb_rtn

    End Function

    Public Function GetCode() As String
        ' No selection gives "". Otherwise the code is taken from the parallel array at the same
        ' index.
        If MyBase.SelectedIndex = -1 Then Return ""
        Return p_oItem(MyBase.SelectedIndex).code
    End Function

    Public Function CodeCheck() As Boolean
        ' Empty text counts as valid. Otherwise the part before the first ":" is taken as the
        ' code. For "01:Tokyo", InStr gives 3, and Left(2) yields "01". Text without a colon is
        ' used whole. The result is whether SelectCD found that code.
        If Str.IsSP(Text) Then Return True
        Dim wi_idx As Integer = InStr(Text, ":")
        Dim wsCode As String
        If wi_idx > 0 Then
            wsCode = New Str(Text).Left(wi_idx - 1)
        Else
            wsCode = Text
        End If
        Return (SelectCD(wsCode))
    End Function

    'コード　Check前処理
    Public Function PreCheck() As enum_CBaseCtl_PreCheck Implements IBaseCtl_KeypressCtrl.PreCheck
        Dim ofrm As CForm = FindForm()

        ' Each early return clears the form's error-skip state and asks the caller to skip the
        ' code check. The three cases are: blank text, text equal to the last accepted value, and
        ' a skip required by oESkip.
        If Str.IsSP(Text) Then
            sCode = ""                      'まずコードをブランクする
            ofrm.oESkip.ErrClear()
            Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
        End If

        '前回の値と等しい場合
        If sCode = Text Then
            ofrm.oESkip.ErrClear()
            Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
        End If

        'Nextコントロールに同じコントロールを登録している場合
        If ofrm.oESkip.CheckSkip(Me) = CEskip.enum_CheckSkip.MustSkipCheck Then
            sCode = ""
            ' Marks this pass as skipped, so OnValidated does not store the text as accepted
            ' through CheckOK.
            p_bCheckSkipped = True
            ofrm.oESkip.ErrClear()
            Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
        End If

        Return enum_CBaseCtl_PreCheck.MustCDCheck
    End Function
    'Check 成功時処理
    Public Sub CheckOK() Implements IBaseCtl_KeypressCtrl.CheckOK
        ' Storing the accepted text lets PreCheck skip the check while the text stays the same.
        ' Passing an empty message clears this box's error on the form.
        sCode = Text                                                '今回の値を求められたコードとする
        CType(FindForm(), CForm).oESkip.ErrClear()               ''なんのコントロールかは問わないのでエラースキップコントロールはクリア
        CType(FindForm(), CForm).setErr(Me, "")              'エラーならばエラー情報を登録、正解なら情報を削除
    End Sub
    Public Sub CheckErr() Implements IBaseCtl_KeypressCtrl.CheckErr
        ' Clearing sCode forces a fresh check next time. The box is registered with oESkip. The
        ' form gets oCheck.sMsg as the error, or "" when no check object is set.
        sCode = ""
        CType(FindForm(), CForm).oESkip.SetErr(Me)
        CType(FindForm(), CForm).setErr(Me, If(IsNothing(oCheck), "", oCheck.sMsg))            'エラーならばエラー情報を登録、正解なら情報を削除

    End Sub

    '------全般--------
    'validatig(値が変わった時に自動実行)
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs) Implements IBaseCtl_KeypressCtrl.OnValidating
        ' The skip flag is reset on every pass. When PreCheck says no check is needed, the method
        ' returns before the base call, so Validating handlers are not raised on that pass.
        ' Otherwise oCheck runs first, then the handlers, and CheckErr follows if either
        ' cancelled.
        p_bCheckSkipped = False
        If PreCheck() = enum_CBaseCtl_PreCheck.NotNeedCDCheck Then _
            Exit Sub
        If Not IsNothing(oCheck) Then
            Dim rtn As Boolean = oCheck.Check()
            If rtn = False Then
                e.Cancel = True
            End If
        End If
        MyBase.OnValidating(e)           'イベントハンドラの呼び出し
        If e.Cancel = True Then
            CheckErr()
        End If
    End Sub

    'Validated(値が変わった後に自動実行)、チェックをスキップした値はチェック済みにしない
    Private p_bCheckSkipped As Boolean
    ''' <summary>
    ''' Windows Forms raises Validated only when Validating was not cancelled. Here CheckOK is
    ''' further held back when PreCheck took the oESkip path.
    ''' </summary>
    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnValidated
        If Not p_bCheckSkipped Then CheckOK()
        MyBase.OnValidated(e)           'イベントハンドラの呼び出し
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Display properties and the Items entries are copied one by one. oAttribute, oNextCtl,
        ' oCheck and the oItem array are assigned as they stand rather than through
        ' CCmbItem.Clone. eType and eValueType are not copied, so the clone keeps the defaults All
        ' and Code.
        Dim wObj As Object _
            , wobjComboBox As New CComboBox

        With wobjComboBox
            .BackColor = Me.BackColor
            .Enabled = Me.Enabled
            .ForeColor = Me.ForeColor
            .ItemHeight = Me.ItemHeight
            For Each wObj In Me.Items
                .Items.Add(wObj)
            Next
            .Location = Me.Location
            .MaxLength = Me.MaxLength
            .Size = Me.Size
            .Sorted = Me.Sorted
            .TabIndex = Me.TabIndex
            .TabStop = Me.TabStop
            .Visible = Me.Visible
            .AutoCompleteMode = Me.AutoCompleteMode
            .AutoCompleteSource = Me.AutoCompleteSource
            .DropDownStyle = Me.DropDownStyle

            .sBaseName = New Str(Me.sBaseName)
            .sCode = New Str(Me.sCode)
            .oAttribute = Me.oAttribute
            .oNextCtl = Me.oNextCtl
            .oCheck = Me.oCheck
            .oItem = Me.oItem
        End With

        Return wobjComboBox
    End Function

    Shadows Sub Focus() Implements IBaseCtl.Focus
        MyBase.Focus()
    End Sub

    Public Function IsSP() As Boolean
        Return Str.IsSP(Me.Text)
    End Function

    'DB用テキストの取得
    Public Function getDBStr(Optional ByVal wsBefStr As String = "", Optional ByVal wsAftStr As String = "") As String
        ' The before and after strings wrap sBufferValue before setDBStr is applied. In Code mode
        ' this is the selected code, not the displayed text.
        Return Str.setDBStr(wsBefStr & Me.sBufferValue & wsAftStr)
    End Function

    'オブジェクトに応じたフォーマットを行う
    Public Sub Formating() Implements IBaseCtl_Format.Formating
        ' Only editable styles with non-blank text are formatted. Num uses the attribute's
        ' formatting string, Date uses CtlFormatDate, and other types keep their text. A tooltip
        ' is set when the measured text is wider than the box.
        If Not (Me.DropDownStyle = ComboBoxStyle.DropDown Or Me.DropDownStyle = ComboBoxStyle.Simple) Then
            Exit Sub
        End If
        If Str.IsSP(Me.Text) Then
            Exit Sub
        End If

        Select Case Me.eType
            Case enum_CBaseCtl_StrType.Num
                Me.Text = CForm.CtlFormatNumber(Me.Text, oAttribute.sFormatting)

            Case enum_CBaseCtl_StrType.Date_enum
                Me.Text = CForm.CtlFormatDate(Me.Text)
        End Select

        If (TextRenderer.MeasureText(Me.Text, Me.Font)).Width > Me.Width Then
            CType(FindForm(), CForm).setToolTip(Me)
        End If

    End Sub

    'キー入力イベント直前
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Enter is marked handled before the base call, so the box does not process it as a typed
        ' character.
        If e.KeyChar = Chr(Keys.Enter) Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub
 
End Class
'コマンドボタンのIndex用イベント


Public Class CCtlAry_EventArgs
    Inherits System.EventArgs

    ''' <summary>
    ''' Carries the index of the control that raised the event.
    ''' </summary>
    Private p_iIndex As Integer
    Public Property iIndex() As Integer
        Get
            Return (Me.p_iIndex)
        End Get
        Set(ByVal Value As Integer)
            Me.p_iIndex = Value
        End Set
    End Property
End Class
