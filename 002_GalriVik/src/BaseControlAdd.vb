''' <summary>
''' Declares the contracts for custom form controls. There is a base set every control offers:
''' clear, focus, init, visibility, enabled, a base name and a buffered value. Optional pieces add
''' formatting, a settable maximum length, attributes, locking and next-focus grouping.
''' IBaseCtl_KeypressCtrl extends the attribute contract with input type, text, selection and the
''' enter, leave, validation and check steps.
''' </summary>
Public Interface IBaseCtl
    Sub Clear()
    Property sBaseName As Str
    Property sBufferValue As Str
    Sub Focus()
    Property Visible As Boolean
    Sub Init()
    Property Enabled As Boolean
End Interface
Public Interface IBaseCtl_Format
    Sub Formating()
End Interface
Public Interface ICtlary_HasMaxLengh
    WriteOnly Property iMaxLength As Integer
End Interface
Public Interface IBaseCtl_Attribute
    Property oAttribute As CBaseCtl_CtlAttribute
End Interface
Public Interface IBaseCtl_Lock
    WriteOnly Property Lock As Boolean
End Interface
Public Interface IBaseCtl_Movefocusnext
    Property iGroup As Integer
    Property oNextCtl As System.Windows.Forms.Control
    Property sTabIndex As String
End Interface
Public Interface IBaseCtl_KeypressCtrl
    Inherits IBaseCtl_Attribute
    Property eType As enum_CBaseCtl_StrType
    Property iMaxLength As Integer
    Property Text() As String
    Sub OnEnter(e As System.EventArgs)
    Sub OnLeave(e As EventArgs)
    Function PreCheck() As enum_CBaseCtl_PreCheck
    Function Check() As Boolean
    Sub CheckOK()
    Sub CheckErr()
    Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
    Sub OnValidated(e As System.EventArgs)
    Property oCheck As CCheck
    ReadOnly Property SelectionLength As Integer
    ReadOnly Property SelectionStart As Integer
End Interface
