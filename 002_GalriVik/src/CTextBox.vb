' Provides a text box for code-style entry that checks its value, formats it by type and can open
' a selection list. On entering, numeric and date text is passed through RmSym for editing and the
' box records itself as the form's last control; on leaving, the text is formatted again.
' Validation runs PreCheck, then the attached CCheck, then the base Validating handlers. A cancel
' leads to CheckErr, while an uncancelled pass reaches OnValidated, which stores the accepted text
' in sCode so an unchanged value is not checked again. Init applies attributes, the IME mode and,
' when sSelectSQL is set, an embedded button that opens the selection list.
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' テキストボックス
''' </summary>
''' <remarks></remarks>
<ToolboxBitmap(GetType(System.Windows.Forms.TextBox))> _
Public Class CTextBox
    Inherits TextBox
    Implements IBaseCtl, IBaseCtl_Lock, IBaseCtl_Attribute, IBaseCtl_Movefocusnext, IBaseCtl_KeypressCtrl, System.ICloneable, IBaseCtl_Format
#Region "Properties"
    Dim p_sBaseName As Str
    ''' <summary>
    ''' The input type drives IME mode, alignment and casing in Init, symbol handling in OnEnter and
    ''' sBufferValue, and formatting in Formating.
    ''' </summary>
    Dim p_eType As enum_CBaseCtl_StrType = enum_CBaseCtl_StrType.All

    'IBaseCtl Data
    ''' <summary>
    ''' 現在のコード
    ''' </summary>
    ''' <remarks></remarks>
    Dim p_sCode As Str
    ''' <summary>
    ''' Holds group, formatting, input characters and original colors; Clone hands the same instance
    ''' to the copy, so changes made through one control show in the other.
    ''' </summary>
    Dim p_oAtr As New CBaseCtl_CtlAttribute

    'ナビフォーカス用変数
    Dim p_oNextCtl As Control

    ''' <summary>
    ''' Keeps the base Dispose from running more than once when Dispose is called repeatedly.
    ''' </summary>
    Protected bDisposed As Boolean = False

    ''' <summary>
    ''' 名称セットコントロール
    ''' </summary>
    ''' <remarks></remarks>
    Dim p_oNameCtl As CLabel

    ''' <summary>
    ''' チェック
    ''' </summary>
    ''' <remarks></remarks>
    Dim p_oCheck As CCheck

    ''' <summary>
    ''' Settings read by SelectCD: the dialog title and the column whose value becomes the code.
    ''' </summary>
    Dim p_sSelectTitle As String
    Dim p_sSelectCodeName As String
    Dim p_sColDefTable As String
    Dim p_sColDefColumn As String
    ''' <summary>
    ''' A non-empty value makes Init add the select button, so it must be set before Init is called.
    ''' </summary>
    Dim p_sSelectSQL As Str
    Dim p_oSearchItems As CLstwin.CSearchItems
#End Region

    ''' <summary>
    ''' The Str fields are created up front so sCode and sBaseName are never Nothing on a fresh box;
    ''' CausesValidation makes focus changes raise Validating and Validated.
    ''' </summary>
    Public Sub New()
        p_oAtr = New CBaseCtl_CtlAttribute
        p_sCode = New Str
        p_sBaseName = New Str
        Me.CausesValidation = True
    End Sub

    Protected Overridable Shadows Sub Dispose(ByVal disposing As Boolean)
        If Not Me.bDisposed Then
            MyBase.Dispose(disposing)
        End If
        ' The flag is set after the first call, so later calls skip the base Dispose.
        Me.bDisposed = True
    End Sub

    Public Shadows Sub Dispose()
        ' Disposes managed resources through the guarded overload, then tells the runtime no
        ' finalizer pass is needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "IBaseCtl"
    ''' <summary>
    ''' Stored apart from the control's TabIndex; iTabIndex is the property that maps to TabIndex.
    ''' </summary>
    Dim p_sTabIndex As String

    Public Property sTabIndex() As String Implements IBaseCtl_Movefocusnext.sTabIndex
        Get
            Return p_sTabIndex
        End Get
        Set(ByVal value As String)
            p_sTabIndex = value
        End Set
    End Property

    Public Property iMaxLength() As Integer Implements IBaseCtl_KeypressCtrl.iMaxLength
        Get
            Return MyBase.MaxLength
        End Get
        Set(ByVal value As Integer)
            MyBase.MaxLength = value
        End Set
    End Property

    Public Overloads Property Enabled() As Boolean Implements IBaseCtl.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    Public Property oNameCtl() As CLabel
        Get
            Return p_oNameCtl
        End Get
        Set(ByVal value As CLabel)
            p_oNameCtl = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the text last accepted by validation, or empty after an error or skipped check;
    ''' PreCheck compares it with Text to decide whether a recheck is needed.
    ''' </summary>
    <Browsable(False)> _
    Public Property sCode() As String
        Get
            Return p_sCode
        End Get
        Set(ByVal value As String)
            p_sCode = value
        End Set
    End Property

    Public Overrides Property Text() As String Implements IBaseCtl_KeypressCtrl.Text
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Private, but still reachable through IBaseCtl_Attribute, which CForm.setAttribute and other
    ''' callers can use.
    ''' </summary>
    <Browsable(False)> _
    Private Property oAttribute() As CBaseCtl_CtlAttribute Implements IBaseCtl_Attribute.oAttribute
        Get
            Return p_oAtr
        End Get
        Set(ByVal value As CBaseCtl_CtlAttribute)
            p_oAtr = value
        End Set
    End Property

    Public Property eType() As enum_CBaseCtl_StrType Implements IBaseCtl_KeypressCtrl.eType
        Get
            Return p_eType
        End Get
        Set(ByVal value As enum_CBaseCtl_StrType)
            p_eType = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property sBaseName() As Str Implements IBaseCtl.sBaseName
        Get
            Return p_sBaseName
        End Get
        Set(ByVal value As Str)
            p_sBaseName = value
        End Set
    End Property

    Public Property iGroup() As Integer Implements IBaseCtl_Movefocusnext.iGroup
        Get
            Return oAttribute.iGroup
        End Get
        Set(ByVal value As Integer)
            oAttribute.iGroup = value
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

    <Browsable(False)> _
    Public Property oNextCtl() As Control Implements IBaseCtl_Movefocusnext.oNextCtl
        Get
            Return p_oNextCtl
        End Get
        Set(ByVal value As Control)
            p_oNextCtl = value
        End Set
    End Property

    ''' <summary>
    ''' Read by Formating for Num boxes and by OnEnter, which unformats numbers only when a format
    ''' is set.
    ''' </summary>
    Public Property sFormatting() As String
        Get
            Return oAttribute.sFormatting
        End Get
        Set(ByVal value As String)
            oAttribute.sFormatting = value
        End Set
    End Property

    Public Property sInputChars() As String
        Get
            Return oAttribute.sInputChars
        End Get
        Set(ByVal value As String)
            oAttribute.sInputChars = value
        End Set
    End Property

    Public Property sSelectTitle() As String
        Get
            Return p_sSelectTitle
        End Get
        Set(ByVal value As String)
            p_sSelectTitle = value
        End Set
    End Property

    Public Property sSelectCodeName() As String
        Get
            Return p_sSelectCodeName
        End Get
        Set(ByVal value As String)
            p_sSelectCodeName = value
        End Set
    End Property

    Public Property sColDefTable() As String
        Get
            Return p_sColDefTable
        End Get
        Set(ByVal value As String)
            p_sColDefTable = value
        End Set
    End Property

    Public Property sColDefColumn() As String
        Get
            Return p_sColDefColumn
        End Get
        Set(ByVal value As String)
            p_sColDefColumn = value
        End Set
    End Property

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnEnter
        MyBase.OnEnter(e)
        Dim oStr As New Str(Text)
        ' Numeric and date boxes pass their text through RmSym before editing.
        If eType = enum_CBaseCtl_StrType.Num Or eType = enum_CBaseCtl_StrType.EDate Or eType = enum_CBaseCtl_StrType.Date_enum Then
            oStr.RmSym()
        End If
        Dim oForm As Form
        If Not oStr.IsSP() Then
            Dim dNum As Double
            Select Case eType
                Case enum_CBaseCtl_StrType.Num
                    ' Both conditions are evaluated because And does not short-circuit; when the
                    ' text parses and a format exists, it is replaced by its number converted back
                    ' to plain text.
                    If Double.TryParse(oStr.Val, dNum) And Not oAttribute.sFormatting.IsSP() Then
                        oStr = Trim(CStr(oStr.S2Dbl()))
                    End If
            End Select
        End If
        ' Text is written back even when unchanged, and SelectAll makes the first keystroke
        ' replace the whole value.
        Text = oStr
        Me.SelectAll()
        oForm = Me.FindForm()
        ' Only a CForm tracks the last focused control; on any other form this step is skipped.
        If TypeOf oForm Is CForm Then
            CType(oForm, CForm).oLastCtl = Me
        End If
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnLeave
        ' Formatting runs before the base Leave so Leave handlers already see the formatted text.
        Formating()
        MyBase.OnLeave(e)
    End Sub

    ''' <summary>
    ''' Each read gives a new Str built from Text; the setter takes the Str's Val.
    ''' </summary>
    <Browsable(False)> _
    Public Property sStr() As Str
        Get
            Return New Str(Text)
        End Get
        Set(ByVal value As Str)
            Text = value.Val
        End Set
    End Property
#End Region

#Region "IBaseCtl_Lock"
    ''' <summary>
    ''' ロック
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property Lock() As Boolean Implements IBaseCtl_Lock.Lock
        Set(ByVal value As Boolean)
            ' Locking makes the box read-only, gives it system control colors and drops it from
            ' the tab order; unlocking restores the original colors held in the attribute object.
            If value Then
                With Me
                    .ReadOnly = True
                    .ForeColor = System.Drawing.SystemColors.ControlText
                    .BackColor = System.Drawing.SystemColors.Control
                    .TabStop = False
                End With
            Else
                With Me
                    .ReadOnly = False
                    .TabStop = True
                    .ForeColor = Me.oAttribute.oOrgFColor
                    .BackColor = Me.oAttribute.oOrgBColor
                End With
            End If

        End Set
    End Property

#End Region
    ''' <summary>
    ''' クリア
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Clear() Implements IBaseCtl.Clear
        ' sCode is cleared together with Text so a later validation does not treat the empty value
        ' as already accepted.
        Me.Text = ""
        Me.sCode = ""
    End Sub

    ''' <summary>
    ''' デフォルトコントロール初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init() Implements IBaseCtl.Init
        CForm.setAttribute(Me, Me.oAttribute)
        ' The select button exists only when sSelectSQL holds a non-empty statement at the time
        ' Init runs.
        If Not IsNothing(Me.sSelectSQL) And Not Str.IsSP(Me.sSelectSQL) Then
            'SQL選択がある場合　コードクリックボタンを作成
            Dim oSelectCDBtn As New CButton
            oSelectCDBtn.oImage = My.Resources.書類
            ' The button sits inside the text box at its right edge, e.g. a client width of 120
            ' and an image width of 16 give Left = 104.
            oSelectCDBtn.Left = Me.ClientRectangle.Width - oSelectCDBtn.oImage.Width

            ' Centers the button vertically; the division result is rounded into an Integer, so a
            ' height of 21 with a 16-pixel image gives 2.5, which rounds to 2. The value is
            ' clamped at 0 when the image is taller than the box.
            Dim iTop As Integer = (Me.ClientRectangle.Height - oSelectCDBtn.oImage.Height) / 2
            If iTop < 0 Then iTop = 0
            oSelectCDBtn.Top = iTop

            oSelectCDBtn.Name = Me.Name & "_SelectCDbtn"

            ' The arrow cursor replaces the text I-beam over the button, and TabStop False keeps
            ' it out of keyboard navigation.
            oSelectCDBtn.Cursor = Cursors.Arrow
            oSelectCDBtn.TabStop = False


            AddHandler oSelectCDBtn.Click, AddressOf evthdl_SelectCDClick
            ' The button is a child of the text box itself, so it moves and hides with it.
            Me.Controls.Add(oSelectCDBtn)
        End If
    End Sub

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <param name="wi_oCheck"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal wi_oCheck As CCheck)
        ' Runs the base Init first, then attaches the check, then sets IME mode, casing and
        ' alignment from eType; types not listed in the Select keep their current IME mode.
        Init()
        Me.oCheck = wi_oCheck

        'Formatの初期化
        Select Case Me.eType
            Case enum_CBaseCtl_StrType.All
                Me.ImeMode = ImeMode.Off
            Case enum_CBaseCtl_StrType.AlphabetSymbol
                Me.ImeMode = ImeMode.Disable
            Case enum_CBaseCtl_StrType.Date_enum
                Me.ImeMode = ImeMode.Disable
            Case enum_CBaseCtl_StrType.EDate
                Me.ImeMode = ImeMode.Disable
            Case enum_CBaseCtl_StrType.Hankaku
                Me.ImeMode = ImeMode.Disable
            Case enum_CBaseCtl_StrType.LowerAlphabet
                Me.ImeMode = ImeMode.Disable
                Me.CharacterCasing = CharacterCasing.Lower
            Case enum_CBaseCtl_StrType.Num
                Me.ImeMode = ImeMode.Disable
                Me.TextAlign = HorizontalAlignment.Right
            Case enum_CBaseCtl_StrType.NumCD
                Me.ImeMode = ImeMode.Disable
            Case enum_CBaseCtl_StrType.UpperAlphabet
                Me.ImeMode = ImeMode.Disable
                Me.CharacterCasing = CharacterCasing.Upper
            Case enum_CBaseCtl_StrType.UserDefine
                Me.ImeMode = ImeMode.NoControl
            Case enum_CBaseCtl_StrType.Zenkaku
                Me.ImeMode = ImeMode.On
        End Select

    End Sub

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init(ByVal sSQL As String, Optional ByVal woNameCtl As IBaseCtl = Nothing)
        ' Builds a CCheck from the SQL with a fixed invalid-code message; the name control is kept
        ' in oNameCtl only when it is a CLabel.
        Dim oCCheck As New CCheck(Me, sSQL, "コードが無効です。", woNameCtl)
        Init(oCCheck)

        If TypeOf woNameCtl Is CLabel Then
            Me.oNameCtl = woNameCtl
        End If
    End Sub


    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Init(ByVal wi_delCheckFunc As del_CCheck_CheckFunc)
        ' A check built from a delegate gets no name control.
        Dim oCCheck As New CCheck(Me, wi_delCheckFunc, "コードが無効です。", Nothing)
        Init(oCCheck)
    End Sub

#Region "CBaseCtl_Clone"
    ''' <summary>
    ''' 複製
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Clone() As Object Implements System.ICloneable.Clone
        ' The copy gets the same Name, so callers such as control arrays rename it. Text, event
        ' handlers and the embedded select button are not copied; the copy needs its own Init to
        ' get a button.
        Dim o As New CTextBox

        o.Height = Me.Height
        o.Top = Me.Top
        o.Width = Me.Width
        o.Left = Me.Left
        o.Tag = Me.Tag
        o.Name = Me.Name
        o.TextAlign = Me.TextAlign
        o.ForeColor = Me.ForeColor
        o.BackColor = Me.BackColor
        o.BorderStyle = Me.BorderStyle
        o.Enabled = Enabled()
        o.TabIndex = Me.TabIndex
        o.TabStop = Me.TabStop
        o.MaxLength = Me.MaxLength
        o.Multiline = Me.Multiline
        o.CausesValidation = Me.CausesValidation
        o.AcceptsReturn = Me.AcceptsReturn
        o.AcceptsTab = Me.AcceptsTab
        o.ImeMode = Me.ImeMode
        o.PasswordChar = Me.PasswordChar
        o.ReadOnly = Me.ReadOnly
        o.UseSystemPasswordChar = Me.UseSystemPasswordChar
        o.WordWrap = Me.WordWrap
        o.ScrollBars = Me.ScrollBars
        ' sBaseName and sCode get new Str objects, while attribute, check, name label, next
        ' control and search items are shared by reference with this box.
        o.sBaseName = New Str(Me.sBaseName)
        o.sCode = New Str(Me.sCode)
        o.oAttribute = Me.oAttribute
        o.eType = Me.eType
        o.oNextCtl = Me.oNextCtl
        o.oNameCtl = Me.oNameCtl
        o.oCheck = Me.oCheck

        o.sSelectSQL = Me.sSelectSQL
        o.sSelectCodeName = Me.sSelectCodeName
        o.sSelectTitle = Me.sSelectTitle
        o.oSearchItems = Me.oSearchItems


        Return o
    End Function
#End Region

#Region "GalriVik.IBaseCtl"

#Region "Check"
    ''' <summary>
    ''' Check　前処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private p_bCheckSkipped As Boolean
    ''' <summary>
    ''' Returns NotNeedCDCheck in three cases, each clearing the form's error-skip state: empty
    ''' text, text equal to the last accepted sCode, or a skip decision from the form. This assumes
    ''' the box sits on a CForm, because oESkip is read from the form.
    ''' </summary>
    Public Function PreCheck() As enum_CBaseCtl_PreCheck Implements IBaseCtl_KeypressCtrl.PreCheck
        Dim [oF] As CForm = Me.FindForm

        If Str.IsSP(Me.Text) = True Then
            'コードコントロールが空の場合スキップできるかを返す。

            Me.sCode = ""
            ' Empty text has no code, so any name shown for the previous code is cleared too.
            If Not IsNothing(Me.oNameCtl) Then
                Me.oNameCtl.Text = ""
            End If

            [oF].oESkip.ErrClear()

            Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
        End If

        'Check済みの場合
        If Me.sCode = Me.Text Then
            'チェックをスキップする。
            [oF].oESkip.ErrClear()

            ' Text equal to sCode was already accepted, so nothing has to be checked again.
            Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
        End If


        ' A forced skip clears sCode and sets p_bCheckSkipped, so OnValidated does not record this
        ' text and it is checked on a later pass.
        If [oF].oESkip.CheckSkip(Me) = CEskip.enum_CheckSkip.MustSkipCheck Then
            'チェックをスキップする。
            Me.sCode = ""
            p_bCheckSkipped = True
            [oF].oESkip.ErrClear()

            Return enum_CBaseCtl_PreCheck.NotNeedCDCheck
        End If

        Return enum_CBaseCtl_PreCheck.MustCDCheck

    End Function

    ''' <summary>
    ''' コードチェックOK時
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckOK() Implements IBaseCtl_KeypressCtrl.CheckOK
        ' Records the text as the accepted code and clears both the skip error and the form's
        ' error message for this box.
        Me.sCode = Me.Text
        CType(Me.FindForm, CForm).oESkip.ErrClear()
        CType(Me.FindForm, CForm).setErr(Me, "")
    End Sub

    ''' <summary>
    ''' コードチェックエラー時
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckErr() Implements IBaseCtl_KeypressCtrl.CheckErr
        ' Clearing sCode forces the next validation to recheck, and the error is registered with
        ' the skip object before the message is shown.
        Me.sCode = ""
        If Not Me.oNameCtl Is Nothing Then
            Me.oNameCtl.Text = ""
        End If
        CType(Me.FindForm, CForm).oESkip.SetErr(Me)

        ' A cancel from a Validating handler alone has no check message.
        CType(Me.FindForm, CForm).setErr(Me, If(IsNothing(Me.oCheck), "", Me.oCheck.sMsg))
    End Sub

    ''' <summary>
    ''' The flag is reset on each pass so only a skip from this PreCheck affects the following
    ''' OnValidated. When PreCheck says no check is needed, the method returns before the base call,
    ''' so Validating handlers do not run.
    ''' </summary>
    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs) Implements IBaseCtl_KeypressCtrl.OnValidating
        'Check前処理
        p_bCheckSkipped = False
        If Me.PreCheck = enum_CBaseCtl_PreCheck.NotNeedCDCheck Then
            Exit Sub
        End If

        If Not IsNothing(Me.oCheck) Then
            ' A failing CCheck cancels the event; a box with no CCheck relies only on the
            ' Validating handlers.
            Dim bReturn As Boolean = Me.oCheck.Check()
            'Cancel設定
            If bReturn = False Then
                e.Cancel = True
            End If
        End If

        'イベント呼び出し
        MyBase.OnValidating(e)

        'eventのCancel状態を再確認
        If e.Cancel = True Then
            ' Runs for a cancel from either the CCheck or a handler, so both paths clear sCode and
            ' show an error.
            CheckErr()
        End If

    End Sub

    ''' <summary>
    ''' Check
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Check() As Boolean Implements IBaseCtl_KeypressCtrl.Check

        ' Runs the same validation path with fresh arguments and reports True when nothing
        ' cancelled it. OnValidated is not reached here, so a passing Check does not call CheckOK.
        Dim oE As New System.ComponentModel.CancelEventArgs
        oE.Cancel = False
        Me.OnValidating(oE)
        If oE.Cancel = True Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' The framework raises this only after validation that was not cancelled. Empty text also
    ''' reaches it, so sCode takes Text here; text whose check was skipped keeps sCode cleared, so it
    ''' is checked on a later pass.
    ''' </summary>
    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs) Implements IBaseCtl_KeypressCtrl.OnValidated
        'Check成功時
        If Not p_bCheckSkipped Then Me.CheckOK()
        MyBase.OnValidated(e)
    End Sub
#End Region

#End Region

#Region "IBaseCtl_CheckCtl"

    ''' <summary>
    ''' IBaseCtl_Data
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property oCheck() As CCheck Implements IBaseCtl_KeypressCtrl.oCheck
        Get
            Return p_oCheck
        End Get
        Set(ByVal value As CCheck)
            p_oCheck = value
        End Set
    End Property

#End Region

#Region "Function　関数"
    ''' <summary>
    ''' 選択されたテキストの長さ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows ReadOnly Property SelectionLength() As Integer Implements IBaseCtl_KeypressCtrl.SelectionLength
        Get
            Return MyBase.SelectionLength
        End Get
    End Property

    ''' <summary>
    ''' 選択された開始位置
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows ReadOnly Property SelectionStart() As Integer Implements IBaseCtl_KeypressCtrl.SelectionStart
        Get
            Return MyBase.SelectionStart
        End Get
    End Property

    ''' <summary>
    ''' 最後に入力された正しい値
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
        Get
            ' Numeric and date types return RmSym of the text, so callers get the value without
            ' display symbols.
            Select Case Me.eType
                Case enum_CBaseCtl_StrType.Date_enum, enum_CBaseCtl_StrType.EDate, enum_CBaseCtl_StrType.Num
                    Return Str.RmSym(Me.Text)
                Case Else
                    Return Me.Text
            End Select
        End Get
        Set(ByVal value As Str)
            ' Writing a value formats it at once, as if focus had left the box.
            Me.Text = value
            Me.Formating()
        End Set
    End Property

    ''' <summary>
    ''' フォーカス
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Focus() Implements IBaseCtl.Focus
        MyBase.Focus()
    End Sub

    ''' <summary>
    ''' 表示するかどうか
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overloads Property Visible() As Boolean Implements IBaseCtl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property
#End Region

#Region "IBaseCtl_Format"
    ''' <summary>
    ''' Format
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Formating() Implements IBaseCtl_Format.Formating
        ' Num text is formatted with sFormatting and Date_enum text through CtlFormatDate; other
        ' types, EDate included, keep their text.
        If Str.IsSP(Me.Text) = True Then
            'TextBoxが空の場合
            Return
        End If

        Select Case Me.eType
            Case enum_CBaseCtl_StrType.Num
                Me.Text = CForm.CtlFormatNumber(Me.Text, Me.oAttribute.sFormatting)
            Case enum_CBaseCtl_StrType.Date_enum
                Me.Text = GalriVik.CForm.CtlFormatDate(Me.Text)
        End Select
        '「...」処理実施
        If TextRenderer.MeasureText(Text, Font).Width > Me.Width Then
            ' Text wider than the box gets a form tooltip so the full value can still be read;
            ' this needs the box to sit on a CForm.
            CType(Me.FindForm, CForm).setToolTip(Me)
        End If
    End Sub
#End Region

#Region "IBaseCtl_Select"

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property sSelectSQL() As Str
        Get
            Return p_sSelectSQL
        End Get
        Set(ByVal value As Str)
            ' The assigned value is wrapped in a new Str before it is stored.
            p_sSelectSQL = New Str(value)
        End Set
    End Property
    ''' <summary>
    ''' select codeクリックイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub evthdl_SelectCDClick(ByVal sender As Object, ByVal e As System.EventArgs)
        SelectCD()
    End Sub

    ''' <summary>
    ''' select codeダイヤログ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectCD()
        'SQLが無い場合終了
        If sSelectSQL.IsSP Then
            Exit Sub
        End If
        ' The statement is parsed with schema, and the dialog is silently skipped when parsing
        ' fails.
        Dim oParser As New CSqlParser(sSelectSQL, CSqlParser.enum_WithSchema.Yes)
        If Not oParser.bSuccess Then
            'エラー時
            Exit Sub
        End If

        Dim oLw_p As New CLstwin.CLstWin_Parameter

        ' Without a title, the dialog uses the first parsed column's name plus a fixed suffix.
        If Not Str.IsSP(sSelectTitle) Then
            oLw_p.sTitle = sSelectTitle
        Else
            oLw_p.sTitle = oParser(0).ColumnName & "検索"
        End If

        oLw_p.bAutoSearch = False
        oLw_p.bNecessarySearch = False
        ' The parsed statement is split into select-from, where, and a tail of group by, having
        ' and order by that is passed as the ordering part.
        oLw_p.sSelectFrom = oParser.sSelect & vbNewLine & oParser.sFrom & vbNewLine
        oLw_p.sWhere = oParser.sWhere
        oLw_p.sOrder = oParser.sGroupby & vbNewLine & oParser.sHaving & vbNewLine & oParser.sOrderby
        oLw_p.oSearchItems = Me.oSearchItems

        ' Every parsed column becomes a list column.
        For i As Integer = 0 To oParser.Count() - 1
            oLw_p.oLstWinCol.Add(oParser(i))
        Next

        Dim oLstWinSel As New CLstwin
        oLstWinSel.Init(oLw_p)

        ' A closed dialog with no selection leaves the text unchanged. Otherwise the code comes
        ' from the column named by sSelectCodeName, or from the first column when no name is set.
        If Not oLstWinSel.bSelect Then
            Exit Sub
        End If

        'Selectされた時
        If Str.IsSP(sSelectCodeName) Then
            'コード名称が存在しない場合　１件目をコードとする
            Me.sBufferValue = oLstWinSel.oSelectedItem.Itembyindex(0)
        Else
            Me.sBufferValue = oLstWinSel.oSelectedItem(sSelectCodeName)
        End If

        ' The chosen value is validated at once, then focus returns with the text selected for
        ' editing.
        Me.Check()
        Me.Focus()
        Me.SelectAll()


    End Sub
#End Region

#Region "IBaseCtl_KeypressCtrl"
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'Enterを受け付けない
        'ただし、Enter用のヘッダは機能するようにする。
        If e.KeyChar = ControlChars.Cr Then
            ' Enter is marked handled so the box does not take it as input; the base call still
            ' raises KeyPress, and handlers see Handled already set.
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub

#End Region

    ''' <summary>
    ''' Passed unchanged to the selection dialog as its search items.
    ''' </summary>
    <Browsable(False)> _
    Public Property oSearchItems() As CLstwin.CSearchItems
        Get
            Return p_oSearchItems
        End Get
        Set(ByVal value As CLstwin.CSearchItems)
            p_oSearchItems = value
        End Set
    End Property

End Class
