Imports System.Windows.Forms

Public Class CEskip
    Private p_bErrFlg As Boolean = False
    Private p_oErrCtl As Control = Nothing
    Private p_bSkipFlg As Boolean = False
    Private p_bForceCheckFlg As Boolean = False
    ''' <summary>
    ''' Holds the positions of the form's command buttons whose activation requires validation. The
    ''' parameterless constructor leaves it Nothing, so it must be assigned before CheckSkip runs
    ''' while a command button is active.
    ''' </summary>
    Private p_iCheckFuncIDs As List(Of Integer)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' The field keeps the caller's list object itself, so later changes the caller makes to that
    ''' list are seen here.
    ''' </summary>
    Public Sub New(ByRef wi_iCheckFuncID As List(Of Integer))
        p_iCheckFuncIDs = wi_iCheckFuncID
    End Sub
    Public Property bErrFlg() As Boolean
        Get
            Return p_bErrFlg
        End Get
        Set(ByVal Value As Boolean)
            p_bErrFlg = Value
        End Set
    End Property
    Public Property oErrCtl() As Control
        Get
            Return p_oErrCtl
        End Get
        Set(ByVal Value As Control)
            p_oErrCtl = Value
        End Set
    End Property
    Public Property bSkipFlg() As Boolean
        Get
            Return p_bSkipFlg
        End Get
        Set(ByVal Value As Boolean)
            p_bSkipFlg = Value
        End Set
    End Property

    Public Property bForceCheckFlg() As Boolean
        Get
            Return p_bForceCheckFlg
        End Get
        Set(ByVal Value As Boolean)
            p_bForceCheckFlg = Value
        End Set
    End Property
    Public Property iCheckFuncIDs() As List(Of Integer)
        Get
            Return p_iCheckFuncIDs
        End Get
        Set(ByVal Value As List(Of Integer))
            p_iCheckFuncIDs = Value
        End Set
    End Property
    Public Enum enum_CheckSkip
        MustSkipCheck = 0
        NeedCheck = 1
    End Enum
    ''' <summary>
    ''' check this ctl must be check error or not
    ''' </summary>
    Public Function CheckSkip(ByRef ctl As Control) As enum_CheckSkip
        Dim wbNeedCheckFlg As Boolean
        Dim wiCmdfID As Integer
        Dim woCmdf As CButton = Nothing

        ' The control's form must be a CForm, since the CType conversion fails otherwise.
        Dim wF As CForm = CType(ctl.FindForm, CForm)
        Dim woNowActiveCtl As Control = wF.ActiveControl

        If TypeOf woNowActiveCtl Is CButton AndAlso wF.oCmdF.oCol.Contains(woNowActiveCtl) Then
            ' This index in oCol is the ID that is compared against iCheckFuncIDs.
            wiCmdfID = wF.oCmdF.oCol.IndexOf(woNowActiveCtl)
            woCmdf = wF.oCmdF(wiCmdfID)
        End If

        ' With IDs {1, 5}, an active button at index 3 gives MustSkipCheck unless bForceCheckFlg
        ' is set, while index 5 goes on to the next checks.
        If Not IsNothing(woCmdf) AndAlso iCheckFuncIDs.Count > 0 Then
            wbNeedCheckFlg = False
            For I As Integer = 0 To iCheckFuncIDs.Count - 1
                If (wiCmdfID = iCheckFuncIDs(I)) Then
                    wbNeedCheckFlg = True
                End If
            Next
            If Not wbNeedCheckFlg And Not p_bForceCheckFlg Then Return enum_CheckSkip.MustSkipCheck
        End If

        If p_bSkipFlg Then Return enum_CheckSkip.MustSkipCheck
        ' While an error is recorded, only the control that holds it is checked; window handles
        ' are compared, so oErrCtl must not be Nothing when bErrFlg is True.
        If bErrFlg AndAlso oErrCtl.Handle <> ctl.Handle Then Return enum_CheckSkip.MustSkipCheck

        Return enum_CheckSkip.NeedCheck
    End Function

    ''' <summary>
    ''' SetErr and ErrClear always change the control and the flag together, which keeps the handle
    ''' comparison in CheckSkip valid.
    ''' </summary>
    Public Sub SetErr(ByRef ctl As Control)
        oErrCtl = ctl
        bErrFlg = True
    End Sub
    Public Sub ErrClear()
        oErrCtl = Nothing
        bErrFlg = False
    End Sub

    Public Function IsError() As Boolean
        Return bErrFlg
    End Function

End Class
