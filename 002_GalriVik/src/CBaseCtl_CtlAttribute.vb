''' <summary>
''' CBaseCtlで利用するコントロール属性
''' </summary>
''' <remarks></remarks>
Public Class CBaseCtl_CtlAttribute
    Implements ICloneable
    ''' <summary>
    ''' Group number shared by related controls. It is 0 after construction, and only callers give
    ''' the number a meaning.
    ''' </summary>
    Private p_iGroup As Integer
    ''' <summary>
    ''' Maximum input length. It is 0 after construction.
    ''' </summary>
    Private p_iMaxLength As Integer

    Private p_sFormatting As String
    ''' <summary>
    ''' Neither colour field is set by the constructor, so both hold the default Color value until a
    ''' caller records the control's original colours.
    ''' </summary>
    Private p_oOrgForeColor As Drawing.Color
    Private p_oOrgBackColor As Drawing.Color
    Private p_sInputChars As String
    ''' <summary>
    ''' Gives the string fields an empty value rather than Nothing, so reading a fresh instance's
    ''' text properties returns "" and not Nothing.
    ''' </summary>
    Public Sub New()
        p_iGroup = 0
        p_iMaxLength = 0
        p_sFormatting = ""
        p_sInputChars = ""
    End Sub
    ''' <summary>
    ''' グループ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property iGroup() As Integer
        Get
            Return p_iGroup
        End Get
        Set(ByVal Value As Integer)
            p_iGroup = Value
        End Set
    End Property
    ''' <summary>
    ''' 最大長
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property iMaxLength() As Integer
        Get
            Return p_iMaxLength
        End Get
        Set(ByVal Value As Integer)
            p_iMaxLength = Value
        End Set
    End Property
    ''' <summary>
    ''' フォマット
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property sFormatting() As Str
        Get
            Return p_sFormatting
        End Get
        Set(ByVal Value As Str)
            p_sFormatting = Value
        End Set
    End Property
    ''' <summary>
    ''' もともとの色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property oOrgFColor() As Drawing.Color
        Get
            Return p_oOrgForeColor
        End Get
        Set(ByVal Value As Drawing.Color)
            p_oOrgForeColor = Value
        End Set
    End Property
    ''' <summary>
    ''' もともとの背景色
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property oOrgBColor() As Drawing.Color
        Get
            Return p_oOrgBackColor
        End Get
        Set(ByVal Value As Drawing.Color)
            p_oOrgBackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' 入力可能文字
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property sInputChars() As Str
        Get
            Return p_sInputChars
        End Get
        Set(ByVal Value As Str)
            p_sInputChars = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new instance and passes all six values through the public properties, so the copy
    ''' starts equal to this one. The result is typed Object, so callers cast it back to
    ''' CBaseCtl_CtlAttribute.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim oRet As New CBaseCtl_CtlAttribute
        oRet.iGroup = Me.iGroup
        oRet.iMaxLength = Me.iMaxLength
        oRet.oOrgBColor = Me.oOrgBColor
        oRet.oOrgFColor = Me.oOrgFColor
        oRet.sFormatting = Me.sFormatting
        oRet.sInputChars = Me.sInputChars
        Return oRet
    End Function
End Class
