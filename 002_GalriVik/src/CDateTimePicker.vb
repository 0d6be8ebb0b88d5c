' A DateTimePicker that can also be empty and that takes part in the form's input checking. An
' empty field is shown by setting the _isNull flag and replacing the base CustomFormat with a
' literal blank. Format, CustomFormat and Value are shadowed so that callers see a string value
' and the display pattern comes back when a date returns. On validation, PreCheck compares the
' text with sCode, the last accepted value, and with the form's CEskip state to decide whether
' oCheck runs. CheckOK and CheckErr then update sCode and the form's error display. The checking,
' error and tooltip paths need a CForm.
Imports System.ComponentModel

<ToolboxBitmap(GetType(System.Windows.Forms.DateTimePicker))> _
Public Class CDateTimePicker
  Inherits DateTimePicker
  Implements IBaseCtl, IBaseCtl_Lock, IBaseCtl_Attribute, IBaseCtl_Movefocusnext, IBaseCtl_KeypressCtrl, ICloneable

#Region "保留"
  '--- このフォームで必要な変数 ---
  Private _isNull As Boolean
  ''' <summary>
  ''' _nullValue is the text shown while the picker is empty. _customFormat is the pattern used when
  ''' Format is Custom, which is "yyyy/MM/dd" unless it is changed.
  ''' </summary>
  Private _nullValue As String = ""
  Private _format As DateTimePickerFormat = DateTimePickerFormat.Custom
  Private _customFormat As String = "yyyy/MM/dd"
  Private _formatAsString As String

  Public Property sTabIndex As String Implements IBaseCtl_Movefocusnext.sTabIndex
    Get
      Return p_sTabIndex
    End Get
    Set(ByVal value As String)
      p_sTabIndex = value
    End Set
  End Property
  Private p_sTabIndex As String

  ''' <summary>
  ''' This runs the same path as leaving the control by calling OnValidating directly. PreCheck,
  ''' oCheck, the Validating handlers and, on failure, CheckErr all take effect. The result is False
  ''' only when something cancelled.
  ''' </summary>
  Public Function Check() As Boolean Implements IBaseCtl_KeypressCtrl.Check
    Dim e As CancelEventArgs = New CancelEventArgs
    e.Cancel = False
    Me.OnValidating(e)
    If e.Cancel Then
      Return False
    End If
    Return True
  End Function

  Public Property iMaxLength() As Integer Implements IBaseCtl_KeypressCtrl.iMaxLength
    Get
      ' This reports Str.Len of the base Format's enum name, for example "Custom". Values assigned
      ' to it are ignored.
      Return Str.Len(MyBase.Format.ToString())
    End Get
    Set(ByVal value As Integer)
    End Set
  End Property
  Public Overloads Property Enabled As Boolean Implements IBaseCtl.Enabled
    Get
      Return MyBase.Enabled
    End Get
    Set(ByVal Value As Boolean)
      MyBase.Enabled = Value
    End Set
  End Property
  ''' <summary>
  ''' Every write also sets the base CustomFormat, which is the pattern the picker actually draws
  ''' with.
  ''' </summary>
  Private Property FormatAsString() As String
    Get
      Return _formatAsString
    End Get
    Set(ByVal value As String)
      _formatAsString = value
      MyBase.CustomFormat = value
    End Set
  End Property

  ''' <summary>前回正常時のコード（0件時はNULL）</summary>
  <Browsable(False)> _
  Public Property sCode As String
    Get
      Return p_sCode
    End Get
    Set(ByVal value As String)
      p_sCode = value
    End Set
  End Property

  <Browsable(False)> _
  Public Function isNull() As Boolean
    Return _isNull
  End Function

  ''' <summary>
  ''' This only stores the pattern. The pattern reaches the display the next time SetFormat runs,
  ''' which happens on a Format assignment or when an empty picker gets a date again.
  ''' </summary>
  Public Overloads Property CustomFormat() As String
    Get
      Return _customFormat
    End Get
    Set(ByVal Value As String)
      _customFormat = Value
    End Set
  End Property

  ''' <summary>
  ''' After SetFormat applies the pattern, FormatChanged is raised by hand, because the base Format
  ''' itself is not changed here.
  ''' </summary>
  Public Overloads Property Format() As DateTimePickerFormat
    Get
      Return _format
    End Get
    Set(ByVal value As DateTimePickerFormat)
      _format = value
      SetFormat()
      OnFormatChanged(EventArgs.Empty)
    End Set
  End Property

  ''' <summary>
  ''' This chooses the display pattern: the current culture's long date, short date or short time
  ''' pattern, or the shadowed CustomFormat for Custom. The base Format stays Custom as the
  ''' constructor set it, so the display always comes from the base CustomFormat.
  ''' </summary>
  Private Sub SetFormat()
    Dim ci As System.Globalization.CultureInfo = Application.CurrentCulture
    Dim dtfi As System.Globalization.DateTimeFormatInfo = ci.DateTimeFormat

    Select Case _format
      Case DateTimePickerFormat.Long
        FormatAsString = dtfi.LongDatePattern
      Case DateTimePickerFormat.Short
        FormatAsString = dtfi.ShortDatePattern
      Case DateTimePickerFormat.Time
        FormatAsString = dtfi.ShortTimePattern
      Case DateTimePickerFormat.Custom
        FormatAsString = CustomFormat
    End Select
  End Sub

  'Value, SetToDateTimeValue, SetToNullValue にてNULL判定
  Public Overloads Property Value As String
    Get
      If _isNull Then
        Return ""
      Else
        Return MyBase.Value.ToString
      End If
    End Get
    Set(ByVal MyValue As String)
      Dim NewDateTime As DateTime = New DateTime
      ' A blank string, or a string DateTime.TryParse rejects such as "abc", puts the picker into
      ' the empty state. The previous base date stays underneath.
      If Str.IsSP(MyValue) Then
        SetToNullValue()
      ElseIf DateTime.TryParse(MyValue, NewDateTime) Then
        ' The display pattern is restored before the new date is stored, so the date never shows
        ' through the blank format.
        SetToDateTimeValue()
        MyBase.Value = NewDateTime
      Else
        SetToNullValue()
      End If
    End Set
  End Property

  <Browsable(False)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public ReadOnly Property sStr As Str
    Get
      ' This mirrors Value: an empty Str while the picker is empty, otherwise the base date's
      ' ToString.
      If _isNull Then
        Return New Str("")
      Else
        Return New Str(MyBase.Value.ToString)
      End If
    End Get
  End Property

  ''' <summary>
  ''' This acts only on the change from empty to a date: it restores the pattern, clears the flag
  ''' and raises ValueChanged itself. It does so because the base date may be unchanged, and the
  ''' base raises no event in that case.
  ''' </summary>
  Private Sub SetToDateTimeValue()
    If _isNull Then
      SetFormat() 'Set the format and exit the routine if the value is not null
      _isNull = False
      MyBase.OnValueChanged(New EventArgs)
    End If
  End Sub

  ''' <summary>
  ''' The null text is wrapped in single quotes so the format shows it literally. When Str.IsSP
  ''' reports the null text as blank, a single space is used instead, which leaves the field
  ''' visually empty.
  ''' </summary>
  Private Sub SetToNullValue()
    _isNull = True
    If Not Str.IsSP(_nullValue) Then
      MyBase.CustomFormat = "'" & _nullValue & "'"
    Else
      MyBase.CustomFormat = " "
    End If
  End Sub

  <Browsable(False)> _
   Public Overloads Property NullValue() As String
    Get
      Return _nullValue
    End Get
    Set(ByVal MyValue As String)
      _nullValue = MyValue
    End Set
  End Property

  Protected Overrides Sub OnCloseUp(ByVal eventargs As System.EventArgs)

    ' Closing the calendar on an empty picker makes it show the date it holds, but only when no
    ' mouse button is down at the moment of closing.
    If _isNull = True Then
      If Control.MouseButtons = MouseButtons.None Then
        SetToDateTimeValue()
        _isNull = False
      End If
    End If

    MyBase.OnCloseUp(eventargs)
  End Sub

  Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' Delete sends the string form of an empty CDates through the Value setter, which then decides
    ' between the empty state and a date.
    If e.KeyCode = Keys.Delete Then
      Me.Value = CType(New CDates(""), String)
    End If
    MyBase.OnKeyUp(e)
  End Sub

  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' And binds tighter than Or, so these are two range tests. A digit typed into an empty field
    ' first fills in the current date and time, so the base handles the key against a visible date.
    If _isNull AndAlso (Keys.NumPad0 <= e.KeyCode And e.KeyCode <= Keys.NumPad9 _
      Or Keys.D0 <= e.KeyCode And e.KeyCode <= Keys.D9) Then
      Me.Value = Now.ToString() 'If a numeric key is pressed and the value is null, set it back to the default Value.
    End If
    MyBase.OnKeyDown(e)
  End Sub

  Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
    ' Enter is marked handled before the base sees the key press, so the key is not taken as a
    ' typed character.
    If e.KeyChar = ChrW(Keys.Return) Then
      e.Handled = True
    End If
    MyBase.OnKeyPress(e)
  End Sub

  ''' <summary> コンストラクタ </summary>
  ''' <remarks>作成情報</remarks>
  Public Sub New()
    ' The base Format is set to Custom first, so display always comes from the base CustomFormat.
    ' Format = Custom then applies "yyyy/MM/dd" through SetFormat.
    MyBase.New()
    MyBase.Format = DateTimePickerFormat.Custom
    Me.NullValue = " "
    Me.Format = DateTimePickerFormat.Custom
  End Sub


#End Region

#Region "IBaseCtl"
  Private p_sBaseName As New Str

  ''' <summary>コントロールの論理名（実行SQL時使用）を取得・設定します。</summary>
  ''' <remarks>作成情報</remarks>
  <Browsable(False)> _
  Public Property sBaseName() As Str Implements IBaseCtl.sBaseName
    Get
      Return p_sBaseName
    End Get
    Set(ByVal value As Str)
      p_sBaseName = value
    End Set
  End Property

#End Region

#Region "IBaseCtlAttr"
  ''' <summary>
  ''' コントロールの属性（設定方法）を取得・設定します。
  ''' </summary>
  <Browsable(False)> _
  Public Property oAttribute() As CBaseCtl_CtlAttribute Implements IBaseCtl_Attribute.oAttribute
    Get
      Return p_oAtr
    End Get
    Set(ByVal value As CBaseCtl_CtlAttribute)
      p_oAtr = value
    End Set
  End Property

  ''' <summary>
  ''' iGroup is stored inside oAttribute, so replacing oAttribute also replaces the group number.
  ''' </summary>
  Private p_oAtr As New CBaseCtl_CtlAttribute
  ''' <summary>グループック番号</summary>
  ''' <remarks>作成情報</remarks>
  Public Property iGroup() As Integer Implements IBaseCtl_Movefocusnext.iGroup
    Get
      Return Me.oAttribute.iGroup
    End Get
    Set(ByVal value As Integer)
      Me.oAttribute.iGroup = value
    End Set
  End Property

  Public Property iTabIndex() As Integer
    Get
      Return Me.TabIndex
    End Get
    Set(ByVal value As Integer)
      Me.TabIndex = value
    End Set
  End Property

#End Region

#Region "IBaseCtl_Lock"

  ''' <summary>Lock属性を取得・設定します。</summary>
  ''' <remarks>作成情報</remarks>
  Public WriteOnly Property Lock() As Boolean Implements IBaseCtl_Lock.Lock
    Set(ByVal value As Boolean)
      If value Then
        'ロック前の状態を決めると、属性ＡＴＴと干渉するので、
        '値の入力を無効化がいい判断です。
        Me.Enabled = False
        Me.ForeColor = SystemColors.ControlText
        Me.BackColor = SystemColors.Control
      Else
        ' Unlocking restores the colours held in oAttribute, so oOrgFColor and oOrgBColor need to
        ' be filled before Lock is set to False.
        Me.Enabled = True
        Me.ForeColor = oAttribute.oOrgFColor
        Me.BackColor = oAttribute.oOrgBColor
      End If
    End Set
  End Property
#End Region

#Region "IBaseCtl_Clear"
  Public Sub Clear() Implements IBaseCtl.Clear
    ' Clearing goes through the Text setter, that is, CDates("") and then Value.
    Me.Text = ""
  End Sub
#End Region

#Region "IBaseCtl_Movefocusnext"
  'Movefocusnext対応
  ''' <summary>次にフォーカスを移すコントロールを表します。</summary>
  ''' <remarks>作成情報</remarks>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  <Browsable(False)> _
  Public Property oNextCtl() As System.Windows.Forms.Control Implements IBaseCtl_Movefocusnext.oNextCtl
    Get
      Return p_oNextCtl
    End Get
    Set(ByVal value As System.Windows.Forms.Control)
      p_oNextCtl = value
    End Set
  End Property
  Private p_oNextCtl As System.Windows.Forms.Control
#End Region

#Region "IBaseCtl_Check"
  'DBで入力チェックを行うときに利用します。（CCheck参照）

  ''' <summary>DBで入力チェックを行うときに利用します。（CCheck参照）</summary>
  ''' <remarks>作成情報</remarks>
  Public Overloads Sub Init() Implements IBaseCtl.Init
    'なにもしない
  End Sub

  ''' <summary>
  ''' DBで入力チェックを行うときに利用します。
  ''' </summary>
  ''' <remarks>作成情報</remarks>
  Public Overloads Sub Init(ByVal wi_oCheck As CCheck)
    Me.oCheck = wi_oCheck
  End Sub

  ''' <summary>
  ''' DBで入力チェックを行うときに利用します。
  ''' </summary>
  ''' <param name="sSQL">存在チェックのSQL文</param>
  ''' <remarks>作成情報</remarks>
  Public Overloads Sub Init(ByVal sSQL As String)
    ' Both convenience overloads wrap their argument in a CCheck bound to this control, with the
    ' same invalid-code message, and pass it to Init(CCheck), which only stores it.
    Me.Init(New CCheck(Me, sSQL, "コードが無効です。", Nothing))
  End Sub

  ''' <summary>
  ''' DBで入力チェックを行うときに利用します。
  ''' </summary>
  ''' <param name="wi_delCheckFunc">自前チェック内容</param>
  ''' <remarks>作成情報</remarks>
  Public Overloads Sub Init(ByVal wi_delCheckFunc As del_CCheck_CheckFunc)
    Me.Init(New CCheck(Me, wi_delCheckFunc, "コードが無効です。", Nothing))
  End Sub
#End Region

#Region "IBaseCtl_OnLeave 用"
  ''' <summary>IBaseCtl_OnLeave 用の事前チェックを実行</summary>
  Public Function PreCheck() As enum_CBaseCtl_PreCheck Implements IBaseCtl_KeypressCtrl.PreCheck
    ' This decides whether the DB check must run. Empty text clears sCode and needs no check. Text
    ' equal to sCode, which was accepted last time, needs no check either. Changed text needs the
    ' check, unless the form's CEskip says this control must skip it; in that case sCode is
    ' cleared and the skip is flagged. Every path that needs no check clears the CEskip error. The
    ' CType requires the form to be a CForm.
    Dim frm As CForm = CType(Me.FindForm(), CForm)

    '空の場合
    If Str.IsSP(Me.Text) Then
      'コードをクリア
      Me.sCode = ""
      'FORMのEskipをクリア
      frm.oESkip.ErrClear()
      Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
    End If

    If Me.sCode = Me.Text Then
      '前回と同じ値である場合
      '前回と同じ値で、エラーでない場合はEskipをクリア
      frm.oESkip.ErrClear()
      '前回と同じ値で、エラーでない場合はチェック必要なし
      Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
    Else
      '前回と同じ値ではない場合（エラー時含む）
      If frm.oESkip.CheckSkip(Me) = CEskip.enum_CheckSkip.MustSkipCheck Then
        'エラーでOKからのチェックスキップ
        'コードをクリア
        Me.sCode = ""
        p_bCheckSkipped = True
        'FORMのEskipをクリア
        frm.oESkip.ErrClear()
        Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
      End If
    End If
    Return enum_CBaseCtl_PreCheck.MustCDCheck
  End Function
#End Region

#Region "IBaseCtl_Check[Validating]"
  Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs) Implements IBaseCtl_KeypressCtrl.OnValidating
    ' The flag is reset first so that a skip from an earlier validation cannot suppress CheckOK
    ' now.
    p_bCheckSkipped = False
    ' When no check is needed, the base OnValidating is never called, so the Validating handlers
    ' on this control do not run either.
    If Me.PreCheck() = enum_CBaseCtl_PreCheck.NotNeedCDCheck Then
      Exit Sub
    End If

    'デリゲート形式のチェックがある場合は実行する
    If Not IsNothing(Me.oCheck) Then
      Dim bRet As Boolean = Me.oCheck.Check
      '不成立の場合・Cancel
      If Not bRet Then
        e.Cancel = True
      End If
    End If

    ' The base raises Validating after oCheck, so a handler can still cancel a value that oCheck
    ' accepted.
    MyBase.OnValidating(e)

    If e.Cancel Then
      CheckErr()
    End If
  End Sub
#End Region

#Region "IBaseCtl_Check[Validated]"
  ''' <summary>
  ''' CheckOK stores the current text as sCode, which is what lets the next PreCheck skip an
  ''' unchanged value. A value whose check was skipped is not stored, so it is checked later.
  ''' </summary>
  Protected Overrides Sub OnValidated(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnValidated
    ' Validating OK
    If Not p_bCheckSkipped Then CheckOK()
    MyBase.OnValidated(e)
  End Sub
#End Region

#Region "IBaseCtl_Check[OnEnter]"
  ''' <summary>DB入力チェック用インスタンスクラス(CCheck)</summary>
  ''' <remarks>作成情報</remarks>
  <Browsable(False)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property oCheck() As CCheck Implements IBaseCtl_KeypressCtrl.oCheck
    Get
      Return p_oCheck
    End Get
    Set(ByVal value As CCheck)
      p_oCheck = value
    End Set
  End Property
  Private p_oCheck As CCheck

  ''' <summary>
  ''' The control records itself as the CForm's last entered control, in the same way as CCheckBox.
  ''' </summary>
  Protected Overrides Sub OnEnter(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnEnter
    MyBase.OnEnter(e)

    '最後に入ったコントロールを記録
    Dim frm As System.Windows.Forms.Form = Me.FindForm()
    If TypeOf frm Is CForm Then
      CType(frm, CForm).oLastCtl = Me
    End If
  End Sub
#End Region


#Region "toolTip"
  Protected Overrides Sub OnLeave(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnLeave
    ' The form's tooltip is shown only when the text is wider than the control, that is, when part
    ' of the text is hidden.
    If TextRenderer.MeasureText(Me.Text, Me.Font).Width > Me.Width Then
      CType(Me.FindForm(), CForm).setToolTip(Me)
    End If

    MyBase.OnLeave(e)
  End Sub
#End Region

#Region "CDatesクラスを利用している"
  ''' <summary>
  ''' Whatever CDates makes of the text is passed to Value as a string, so text that does not end up
  ''' parseable leaves the picker empty.
  ''' </summary>
  Public Overrides Overloads Property Text() As String Implements IBaseCtl_KeypressCtrl.Text
    Get
      Return MyBase.Text
    End Get
    Set(ByVal value As String)
      '記号削除に利用
      Dim dt As New CDates(value)
      Me.Value = CType(dt, String)
    End Set
  End Property

#End Region

#Region "IBaseCtl_KeypressCtrl"
  Private p_eType As enum_CBaseCtl_StrType
  ''' <summary>入力文字のチェックの種類</summary>
  ''' <remarks>作成情報</remarks>
  Public Property eType() As enum_CBaseCtl_StrType Implements IBaseCtl_KeypressCtrl.eType
    Get
      Return p_eType
    End Get
    Set(ByVal value As enum_CBaseCtl_StrType)
      p_eType = value
    End Set
  End Property

  Public ReadOnly Property SelectionLength() As Integer Implements IBaseCtl_KeypressCtrl.SelectionLength
    Get
      ' Both selection members return a fixed 0.
      Return 0
    End Get
  End Property

  Public ReadOnly Property SelectionStart() As Integer Implements IBaseCtl_KeypressCtrl.SelectionStart
    Get
      Return 0
    End Get
  End Property
#End Region

#Region "Clone"
  ''' <summary>
  ''' コントロールの複製を作成する
  ''' </summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    ' CustomFormat is copied before Format so that the clone's SetFormat applies the copied
    ' pattern. Value is copied as its string, so an empty original gives an empty clone.
    ' oAttribute, eType, oNextCtl and oCheck are assigned as they are rather than rebuilt.
    Dim create As New CDateTimePicker
    '通常カラムでOracleの日付なので、
    '同じ設定を取得する
    With create
      .CalendarFont = Me.CalendarFont
      .CalendarForeColor = Me.CalendarForeColor
      .CalendarMonthBackground = Me.CalendarMonthBackground
      .CalendarTitleBackColor = Me.CalendarTitleBackColor
      .CalendarTitleForeColor = Me.CalendarTitleForeColor
      .CalendarTrailingForeColor = Me.CalendarTrailingForeColor
      .CausesValidation = Me.CausesValidation
      .Checked = Me.Checked
      .CustomFormat = Me.CustomFormat
      .Enabled = Me.Enabled
      .Font = Me.Font
      .Format = Me.Format
      .ImeMode = Me.ImeMode
      .Location = Me.Location
      .ShowCheckBox = Me.ShowCheckBox
      .ShowUpDown = Me.ShowUpDown
      .Size = Me.Size
      .TabIndex = Me.TabIndex
      .TabStop = Me.TabStop
      .Tag = Me.Tag
      .Value = Me.Value
      .Visible = Me.Visible

      .sBaseName = New Str(Me.sBaseName)
      .sCode = New Str(Me.sCode)
      .oAttribute = Me.oAttribute
      .eType = Me.eType
      .oNextCtl = Me.oNextCtl
      .oCheck = Me.oCheck
    End With
    Return create
  End Function
#End Region

#Region "IBaseCtl_Buffer"
  ''' <summary>
  ''' Inputチェック用のバッファを準備
  ''' </summary>
  <Browsable(False)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
    Get
      'データベースに登録する記号は削除
      Return Str.RmSym(Me.Text)
    End Get
    Set(ByVal value As Str)
      ' Writes pass through CDates.Fmt and then the Value setter, so a buffer that does not parse
      ' leaves the picker empty.
      Me.Value = CDates.Fmt(value, "")
    End Set
  End Property
#End Region

#Region "Focus 予備"
  Public Overloads Sub Focus() Implements IBaseCtl.Focus
    MyBase.Focus()
  End Sub
#End Region

#Region "Visible 予備"
  Public Overloads Property Visible() As Boolean Implements IBaseCtl.Visible
    Get
      Return MyBase.Visible
    End Get
    Set(ByVal value As Boolean)
      MyBase.Visible = value
    End Set
  End Property
#End Region

#Region "独自チェック用"
  ''' <summary>
  ''' チェック処理OK時
  ''' </summary>
  ''' <remarks>作成情報</remarks>
  Public Sub CheckOK() Implements IBaseCtl_KeypressCtrl.CheckOK
    '正常終了時には正常なコードを保持
    Me.sCode = Me.Text
    'FORMのESKIPをクリア
    CType(Me.FindForm(), CForm).oESkip.ErrClear()
    CType(Me.FindForm(), CForm).setErr(Me, "")
  End Sub

  ''' <summary>
  ''' チェック処理NG時
  ''' </summary>
  ''' <remarks>作成情報</remarks>
  Public Sub CheckErr() Implements IBaseCtl_KeypressCtrl.CheckErr
    '次のイベント発生回避
    Me.sCode = ""
    'FORMのESKIPに記録
    CType(Me.FindForm(), CForm).oESkip.SetErr(Me)
    ' A cancel from a Validating handler alone has no check message.
    CType(Me.FindForm(), CForm).setErr(Me, If(IsNothing(Me.oCheck), "", Me.oCheck.sMsg))
  End Sub

  ''' <summary>
  ''' p_sCode holds a Str, while sCode exposes a String, with a conversion on each access.
  ''' </summary>
  Private p_sCode As Str
  Private p_bCheckSkipped As Boolean
#End Region


End Class
