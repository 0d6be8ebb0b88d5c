' A CheckBox whose value is a pair of codes rather than its caption. Reading Text yields sCodeOn
' when the box is checked and sCodeOff when it is not, and writing Text checks the box only for a
' value equal to sCodeOn. sBufferValue and sStr both go through that Text, so code that reads or
' fills controls by value sees "1" or "0" by default. OnEnter records the control as the form's
' last entered control when the form is a CForm. Clone copies the settings, codes and check state,
' and it passes the Click handlers on to the new instance.
Imports System.ComponentModel

<ToolboxBitmap(GetType(System.Windows.Forms.CheckBox))> _
Public Class CCheckBox
  Inherits System.Windows.Forms.CheckBox
  Implements IBaseCtl, ICloneable

#Region "IBaseCtlロック属性"
  ''' <summary>
  ''' This forwards to the base so that IBaseCtl.Enabled is met by the CheckBox's own enabled state.
  ''' </summary>
  Public Overloads Property Enabled As Boolean Implements IBaseCtl.Enabled
    Get
      Return MyBase.Enabled
    End Get
    Set(ByVal Value As Boolean)
      MyBase.Enabled = Value
    End Set
  End Property

  ''' <summary>ON時に渡すコード</summary>
  Public Property sCodeOn() As String
    Get
      Return Me.p_sCodeOn
    End Get
    Set(ByVal value As String)
      Me.p_sCodeOn = value
    End Set
  End Property
  Private p_sCodeOn As String = "1"

  ''' <summary>OFF時に渡すコード</summary>
  Public Property sCodeOff() As String
    Get
      Return Me.p_sCodeOff
    End Get
    Set(ByVal value As String)
      Me.p_sCodeOff = value
    End Set
  End Property
  Private p_sCodeOff As String = "0"

#End Region

#Region "IBaseCtl_Buffer"
  <Browsable(False)> _
     Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
    Get
      ' Here Me.Text resolves to the shadowed Text below, so the buffer holds a code, not the
      ' caption.
      Return Me.Text
    End Get
    Set(ByVal value As Str)
      Me.Text = value
    End Set
  End Property
#End Region

#Region "Textプロパティ【チェック結果 ON/OFFどちらか】 処理中対応"

  ''' <summary>
  ''' This shadows only the String Text seen through CCheckBox; the visible label set through the
  ''' base Text is left untouched.
  ''' </summary>
  Public Overloads Property Text() As String
    Get
      If Me.Checked Then
        Return Me.sCodeOn
      Else
        Return Me.sCodeOff
      End If
    End Get
    Set(ByVal value As String)

      ' Only an exact match with sCodeOn checks the box. With the default codes, setting "1"
      ' checks it, while "0", "2" or Nothing unchecks it, and Text then reads back "0".
      If Me.sCodeOn = value Then
        Me.Checked = True
      Else
        Me.Checked = False
      End If
    End Set
  End Property
  ''' <summary>
  ''' After Clear unchecks the box, Text returns sCodeOff.
  ''' </summary>
  Public Sub Clear() Implements IBaseCtl.Clear
    Me.Checked = False
  End Sub
#End Region


#Region "IBaseCtl_Name[sBaseName]"
  ''' <summary>
  ''' The name is kept as a String, and the property converts between it and Str on every get and
  ''' set.
  ''' </summary>
  Private p_sBaseName As String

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

#Region "Clone"
  ''' <summary>
  ''' コントロールの複製を作成する
  ''' </summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    ' Layout, appearance and check state are copied first, then the codes and the code value.
    ' Finally, the Click handlers are shared with the new control.
    Dim create As New CCheckBox
    With create
      .AutoCheck = Me.AutoCheck
      .AutoEllipsis = Me.AutoEllipsis
      .AutoSize = Me.AutoSize
      .BackColor = Me.BackColor
      .CausesValidation = Me.CausesValidation
      .CheckAlign = Me.CheckAlign
      .Checked = Me.Checked
      .CheckState = Me.CheckState
      .Enabled = Me.Enabled
      .FlatStyle = Me.FlatStyle
      .Font = Me.Font
      .ForeColor = Me.ForeColor
      .Location = Me.Location
      .Size = Me.Size
      .TabIndex = Me.TabIndex
      .TabStop = Me.TabStop
      .Tag = Me.Tag
      .TextAlign = Me.TextAlign
      .TextImageRelation = Me.TextImageRelation
      .UseVisualStyleBackColor = Me.UseVisualStyleBackColor
      .Visible = Me.Visible

      .sCodeOn = Me.sCodeOn
      .sCodeOff = Me.sCodeOff
      ' The code is copied after the codes it is read against.
      .Text = Me.Text
      .sBaseName = New Str(Me.sBaseName)

      'クリックイベントを新コントロールに渡す
      Dim handlers As System.ComponentModel.EventHandlerList = Me.Events()
      ' The list is keyed by Control's own key object: EventClick on .NET, ClickEvent on Mono.
      Dim oKey As Reflection.FieldInfo = GetType(Control).GetField("EventClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
      If IsNothing(oKey) Then oKey = GetType(Control).GetField("ClickEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
      ' Events stores the subscribed Click delegate under Control's key. The combined delegate
      ' fetched here is added to the clone's Click, so every handler attached to the original also
      ' runs when the clone is clicked.
      AddHandler .Click, CType(handlers.Item(oKey.GetValue(Nothing)), System.EventHandler)
    End With
    Return create
  End Function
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

#Region " IBaseCtl_Check[OnEnter] "
  Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
    MyBase.OnEnter(e)

    '最後に入ったコントロールを記録
    Dim frm As System.Windows.Forms.Form = Me.FindForm()
    ' Only a CForm keeps oLastCtl; on any other form, or with no form, entering the control
    ' records nothing.
    If TypeOf frm Is CForm Then
      CType(frm, CForm).oLastCtl = Me
    End If
  End Sub
#End Region

#Region " IBaseCtl_KeyCheck[sStr]"
  <Browsable(False)> _
  Public ReadOnly Property sStr As Str
    Get
      ' A new Str is built around the code value on every read.
      Return New Str(Me.Text)
    End Get
  End Property
#End Region


  ''' <summary>
  ''' There is nothing to prepare for a check box, so the IBaseCtl call is accepted and ignored.
  ''' </summary>
  Public Sub Init() Implements IBaseCtl.Init
  End Sub

End Class
