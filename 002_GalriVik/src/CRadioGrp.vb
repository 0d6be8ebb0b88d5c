' A GroupBox that acts as one input over the CRadioButtons placed directly inside it. Its Text is
' the sCode of the checked button, and setting Text checks the button that carries that code.
' sBufferValue and sStr both pass through this Text. Init must be called after the buttons are
' added. It hooks each button's CheckedChanged so that a change in the selected code raises the
' group's own Validated event.
Imports System.ComponentModel

<ToolboxBitmap(GetType(System.Windows.Forms.GroupBox))> _
Public Class CRadioGrp
  Inherits System.Windows.Forms.GroupBox
  Implements IBaseCtl

#Region "IBaseCtlロック属性"
  Public Overloads Property Enabled As Boolean Implements IBaseCtl.Enabled
    Get
      Return MyBase.Enabled
    End Get
    Set(ByVal Value As Boolean)
      MyBase.Enabled = Value
    End Set
  End Property

  ''' <summary>
  ''' 前回チェック時のコード
  ''' </summary>
  ''' <remarks>作成情報</remarks>
  Private sCode As String


  Public Overloads Property Text As String
    Get
      ' Only direct children are searched, and the first checked CRadioButton wins. With none
      ' checked, the result is Nothing.
      For Each ctrl As System.Windows.Forms.Control In Me.Controls
        If TypeOf ctrl Is CRadioButton Then
          With CType(ctrl, CRadioButton)
            If .Checked Then
              Return .sCode
            End If
          End With
        End If
      Next
      Return Nothing
    End Get
    Set(ByVal value As String)
      ' A blank value returns without changing anything, so it does not uncheck the current
      ' button; Clear does that. A code that no button carries also leaves the selection as it is.
      If Str.IsSP(value) Then
        Exit Property
      End If

      'With句で書きなおし（System.NullReferenceExceptionに対応）
      Dim ctrl As System.Windows.Forms.Control
      For Each ctrl In Me.Controls
        If TypeOf ctrl Is CRadioButton Then
          With CType(ctrl, CRadioButton)
            If .sCode = value Then
              .Checked = True
              Exit Property
            End If
          End With
        End If
      Next
    End Set
  End Property

  Public Sub Clear() Implements IBaseCtl.Clear
    ' Once every button is unchecked, Text returns Nothing.
    For Each ctrl As System.Windows.Forms.Control In Me.Controls
      If TypeOf ctrl Is CRadioButton Then CType(ctrl, CRadioButton).Checked = False
    Next
  End Sub

  ''' <summary>コントロールの論理名（実行SQL時使用）を取得・設定します。</summary>
  ''' <remarks>作成情報</remarks>
  <Browsable(False)> _
  Public Property sBaseName() As Str Implements IBaseCtl.sBaseName
    Get
      Return Me.p_sBaseName
    End Get
    Set(ByVal value As Str)
      Me.p_sBaseName = value
    End Set
  End Property
  Private p_sBaseName As String

#End Region

#Region "IBaseCtl_Buffer"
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

#Region " ラジオグループからの抽出時"
  <Browsable(False)> _
       Public ReadOnly Property sStr As Str
    Get
      Return New Str(Me.Text)
    End Get
  End Property
#End Region

#Region " ラジオグループにデリゲートを指定した場合は上記同様、グループ単位に発生"

  ''' <summary>
  ''' Each call adds one more handler per button, so this should run once per set of buttons; a
  ''' second call makes every change raise Validated twice.
  ''' </summary>
  Public Sub Init() Implements IBaseCtl.Init
    Dim ctrl As System.Windows.Forms.Control
    For Each ctrl In Me.Controls
      If TypeOf ctrl Is CRadioButton Then
        Dim rb As System.Windows.Forms.RadioButton = CType(ctrl, CRadioButton)
        AddHandler rb.CheckedChanged, AddressOf Me.evthdl_CheckedChanged
      End If
    Next
  End Sub

  Protected Sub evthdl_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    ' sCode holds the code last reported, and events that leave the selected code unchanged are
    ' ignored. Otherwise the group's Validated is raised first and the new code is recorded after
    ' it.
    If Me.Text = Me.sCode Then
      Exit Sub
    End If
    MyBase.OnValidated(e)
    Me.sCode = Me.Text

  End Sub
#End Region

End Class
