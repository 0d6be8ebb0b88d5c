''' <summary>
''' A RadioButton carrying an sCode string, which CRadioGrp reports as its Text while this button is
''' the checked one.
''' </summary>
<ToolboxBitmap(GetType(System.Windows.Forms.RadioButton))> _
Public Class CRadioButton
  Inherits System.Windows.Forms.RadioButton

#Region "IBaseCtlロック属性"

  ''' <summary>このコントロール選択時に采番されるコード（性別1.2など）</summary>
  Public Property sCode() As String
    Get
      Return Me.p_sCode
    End Get
    Set(ByVal value As String)
      Me.p_sCode = value
    End Set
  End Property
  Private p_sCode As String
#End Region

End Class
