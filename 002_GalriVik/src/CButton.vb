' A WinForms button that can take its size and outline from a bitmap and that also answers the
' IBaseCtl members. When the window handle is created, OnHandleCreated passes oImage to
' UpdateRegion. UpdateRegion resizes the button to the bitmap and clips its window region to the
' pixels that are not fully transparent. OnPaint then draws that bitmap in place of the standard
' face. The oImage setter only stores the bitmap, so the image must be set before the handle
' exists. The IBaseCtl members forward to the base Button, and Clone builds a new CButton with the
' same appearance and layout.
Imports System.ComponentModel
''' <summary>窓用ボタン</summary>
<ToolboxBitmap(GetType(System.Windows.Forms.Button))> _
Public Class CButton
  Inherits System.Windows.Forms.Button
  Implements System.ICloneable, IBaseCtl

  ''' <summary>コンストラクタ</summary>
  Public Sub New()
    MyBase.New()
  End Sub

#Region "IBasectrl 属性"
  ''' <summary>該当ボタンのID </summary>
  Public Property iID() As Integer
    Get
      Return p_iID
    End Get
    Set(ByVal value As Integer)
      p_iID = value
    End Set
  End Property
  Private p_iID As Integer
#End Region

#Region "IBaseCtl_Clear[Clear]"
  ''' <summary>
  ''' Clearing a button has no effect; the IBaseCtl call is accepted and ignored.
  ''' </summary>
  Public Sub Clear() Implements IBaseCtl.Clear
  End Sub
#End Region


#Region "IBaseCtl_Lock[Enabled]"
  ''' <summary>
  ''' This shadows Enabled only so that the base property can satisfy IBaseCtl.Enabled; reads and
  ''' writes go straight to the Button.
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
  'ｺﾝﾄﾛｰﾙの論理名（実行SQL時使用）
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
  Private p_sBaseName As New Str
#End Region

#Region "IBaseCtl_Clone_...[Clone]"
  ''' <summary>
  ''' Appearance, layout and tab settings are copied one by one into a fresh CButton. sBaseName is
  ''' wrapped in a new Str, so the clone does not hold the original's instance.
  ''' </summary>
  Public Function Clone() As Object Implements ICloneable.Clone
    Dim create As New CButton
    '同じ設定を取得する
    With create
      .AutoEllipsis = Me.AutoEllipsis
      .AutoSize = Me.AutoSize
      .AutoSizeMode = Me.AutoSizeMode
      .BackColor = Me.BackColor
      .CausesValidation = Me.CausesValidation
      .Enabled = Me.Enabled
      .FlatStyle = Me.FlatStyle
      .Font = Me.Font
      .ForeColor = Me.ForeColor
      .Location = Me.Location
      .Size = Me.Size
      .TabIndex = Me.TabIndex
      .TabStop = Me.TabStop
      .Tag = Me.Tag
      .Text = Me.Text
      .TextAlign = Me.TextAlign
      .TextImageRelation = Me.TextImageRelation
      .UseVisualStyleBackColor = Me.UseVisualStyleBackColor
      .Visible = Me.Visible

      .sBaseName = New Str(Me.sBaseName)
    End With
    Return create
  End Function
#End Region

#Region "IBaseCtl_Buffer"
  ''' <summary>
  ''' For a button, the buffer value is its caption: reading returns Text, and writing replaces it.
  ''' </summary>
  <Browsable(False)> _
   Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
    Get
      Return Me.Text
    End Get
    Set(ByVal value As Str)
      Me.Text = value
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

#Region "IBaseCtl_Init"
  Public Sub Init() Implements IBaseCtl.Init
    'なにもしない！
  End Sub
#End Region

  ''' <summary>
  ''' The &amp;HB bits are ORed into whatever window style the base button asks for, each time the
  ''' handle is created.
  ''' </summary>
  Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
    Get
      Dim param As CreateParams = MyBase.CreateParams
      param.Style = param.Style Or &HB
      Return param
    End Get
  End Property

  ''' <summary>
  ''' The region is built before the base handler runs, so the button already has the bitmap's size
  ''' and shape when the HandleCreated event is raised.
  ''' </summary>
  Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
    Me.UpdateRegion(oImage)
    MyBase.OnHandleCreated(e)
  End Sub

  ''' <summary>
  ''' The region starts as a rectangle covering the whole bitmap, and each pixel with alpha 0 is cut
  ''' out as its own 1x1 rectangle. For example, a 3x2 bitmap whose top-left pixel is transparent
  ''' gives a 3x2 button whose visible and clickable area is those 6 pixels minus (0,0). A Nothing
  ''' bitmap leaves the size and region untouched.
  ''' </summary>
  Private Sub UpdateRegion(ByVal woBitmap As System.Drawing.Bitmap)
    If IsNothing(woBitmap) Then Exit Sub
    Me.Width = woBitmap.Width
    Me.Height = woBitmap.Height
    Dim box As New Rectangle(0, 0, woBitmap.Width, woBitmap.Height)
    Dim rgn As New Region(box)                   'RGNオブジェクトの生成

    For y As Integer = 0 To woBitmap.Height - 1     '高さ分繰り返し
      For x As Integer = 0 To woBitmap.Width - 1    '幅の分繰り返し
        Dim pxlclr As Color = woBitmap.GetPixel(x, y) '座標色判断
        If pxlclr.A = 0 Then                          'X位置座標とY位置座標の画素が透過色ならば
          rgn.Exclude(New Rectangle(x, y, 1, 1))        '除去（透過色）
        End If                                          '条件終了
      Next x                                        'X軸カウントアップ
    Next y                                          'Y軸カウントアップ

    ' Assigning Region limits both drawing and mouse hits to the pixels that remain.
    Me.Region = rgn                                 'ボタンの完成
  End Sub

  Private p_oImage As Bitmap
  ''' <summary>設定する画像（切り抜く場合GIFもしくは透明色のあるBMP) </summary>
  Public Property oImage As Drawing.Bitmap
    Get
      Return p_oImage
    End Get
    Set(ByVal value As System.Drawing.Bitmap)
      p_oImage = value
    End Set
  End Property

  ''' <summary>
  ''' The bitmap is drawn unscaled at the top-left corner, which matches the client area because
  ''' UpdateRegion sized the button to the bitmap.
  ''' </summary>
  Private Sub DrawImage(ByVal g As System.Drawing.Graphics)
    g.DrawImage(oImage, 0, 0)
  End Sub

  ''' <summary>
  ''' When an image is set, base painting is skipped entirely, so the caption, border and focus cues
  ''' of the standard button are not drawn.
  ''' </summary>
  Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
    If Not IsNothing(oImage) Then
      DrawImage(pevent.Graphics)
    Else
      MyBase.OnPaint(pevent)
    End If
  End Sub
End Class
