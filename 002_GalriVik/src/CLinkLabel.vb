Imports System.ComponentModel

''' <summary>
''' Wraps a LinkLabel so it can serve as an IBaseCtl and be duplicated through ICloneable, while the
''' toolbox shows the stock LinkLabel icon.
''' </summary>
<ToolboxBitmap(GetType(System.Windows.Forms.LinkLabel))> _
Public Class CLinkLabel
  Inherits System.Windows.Forms.LinkLabel
  Implements IBaseCtl, ICloneable

#Region "IBaseCtl_Clear(削除)"

  ''' <summary>
  ''' Clearing through the base Text still raises OnTextChanged.
  ''' </summary>
  Public Sub Clear() Implements IBaseCtl.Clear
    MyBase.Text = ""
  End Sub
#End Region


#Region "IBaseCtlロック属性"
  ''' <summary>
  ''' Only forwards to the base Enabled, so the interface and the control always report the same
  ''' state.
  ''' </summary>
  Public Overloads Property Enabled As Boolean Implements IBaseCtl.Enabled
    Get
      Return MyBase.Enabled
    End Get
    Set(ByVal Value As Boolean)
      MyBase.Enabled = Value
    End Set
  End Property
#End Region

#Region "IBaseCtl_Name[sBaseName]"
  ''' <summary>
  ''' Stays Nothing until assigned, and Clone reads it when building the copy.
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

#Region "IBaseCtl_String(バッファ取得用・予備)"

  ''' <summary>
  ''' Goes through Text, so a write here also runs OnTextChanged and its tooltip check.
  ''' </summary>
  <Browsable(False)> _
  Public Property sBufferValue As Str Implements IBaseCtl.sBufferValue
    Get
      Return Me.Text
    End Get
    Set(ByVal value As Str)
      Me.Text = value
    End Set
  End Property

#End Region

#Region "Clone"
  ''' <summary>
  ''' コントロールの複製を作成する
  ''' </summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    ' The new label has no parent, so its Text assignment finds no CForm and sets no tooltip; the
    ' caller must add it to a container.
    Dim create As New CLinkLabel
    With create
      .ActiveLinkColor = Me.ActiveLinkColor
      .AutoEllipsis = Me.AutoEllipsis
      .AutoSize = Me.AutoSize
      .BackColor = Me.BackColor
      .CausesValidation = Me.CausesValidation
      .BorderStyle = Me.BorderStyle
      .DisabledLinkColor = Me.DisabledLinkColor
      .Enabled = Me.Enabled
      .Font = Me.Font
      .ForeColor = Me.ForeColor
      .LinkArea = Me.LinkArea
      .LinkBehavior = Me.LinkBehavior
      .LinkColor = Me.LinkColor
      .LinkVisited = Me.LinkVisited
      .Location = Me.Location
      .Size = Me.Size
      .TabIndex = Me.TabIndex
      .TabStop = Me.TabStop
      .Tag = Me.Tag
      ' Font and Size are copied before Text, so the width test in OnTextChanged measures with the
      ' copied values.
      .Text = Me.Text
      .TextAlign = Me.TextAlign
      .Visible = Me.Visible
      .VisitedLinkColor = Me.VisitedLinkColor

      ' Gives the clone its own Str object instead of the source's reference.
      .sBaseName = New Str(Me.sBaseName)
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

#Region " toolTip "
  ''' <summary>
  ''' Sets a tooltip when the text is wider than the label and the label is on a CForm; a label not
  ''' yet on one, as while it is being set up, gets none.
  ''' </summary>
  Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
    ' For example, text measuring 120 pixels in a 100-pixel label on a CForm calls setToolTip,
    ' while text exactly 100 pixels wide does not.
    If TextRenderer.MeasureText(Me.Text, Me.Font).Width > Me.Width AndAlso TypeOf Me.FindForm() Is CForm Then
      CType(Me.FindForm(), CForm).setToolTip(Me)
    End If

    ' Runs after the tooltip step, so TextChanged handlers see it already applied.
    MyBase.OnTextChanged(e)
  End Sub
#End Region


  ''' <summary>
  ''' Builds a new Str on every read.
  ''' </summary>
  <Browsable(False)> _
       Public ReadOnly Property sStr As Str
    Get
      ' Wraps the caption, since this class does not hide Text.
      Return New Str(Me.Text)
    End Get
  End Property

  ''' <summary>
  ''' Does nothing.
  ''' </summary>
  Public Sub Init() Implements IBaseCtl.Init
  End Sub

End Class
