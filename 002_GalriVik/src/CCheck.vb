Imports System.Windows.Forms
''' <summary>
''' Validates one control's value in up to three stages run by Check: a SQL lookup, a delegate, then
''' the evt_Check event. The first stage that fails stops the rest and leaves its message in sMsg.
''' </summary>
Public Class CCheck
    Private Const pC_sDefaultMsg = "コードが無効です。"
    Private p_sSQL As String
    Private p_oCtl As IBaseCtl
    Private p_delCheckFunc As del_CCheck_CheckFunc
    Private p_sDefaultMsg As String = pC_sDefaultMsg
    Private p_sMsg As String
    Private p_oNameCtl As IBaseCtl

    ''' <summary>
    ''' Both arguments are passed by reference, so a handler can set bCancel to True to fail the
    ''' check and can replace sErrMsg; Check then copies sErrMsg into sMsg.
    ''' </summary>
    Public Event evt_Check(ByVal sender As CCheck, ByRef bCancel As Boolean, ByRef sErrMsg As String)

    Public Sub OnCheck(ByRef bCancel As Boolean, ByRef sErrMsg As String)
        RaiseEvent evt_Check(Me, bCancel, sErrMsg)
    End Sub

    Property oNameCtl() As IBaseCtl
        Get
            Return p_oNameCtl
        End Get
        Set(ByVal Value As IBaseCtl)
            p_oNameCtl = Value
        End Set
    End Property

    Property sMsg() As String
        Get
            Return p_sMsg
        End Get
        Set(ByVal Value As String)
            p_sMsg = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Lookup form: SQL may contain the placeholder [CODE], which Check fills with the control's
    ''' buffer value before running it. A returned row counts as valid.
    ''' </summary>
    Public Sub New(ByVal oCtl As IBaseCtl, ByVal SQL As Str, Optional ByVal sMsg As String = pC_sDefaultMsg, Optional ByVal oNameCtl As IBaseCtl = Nothing)
        p_oCtl = oCtl
        p_sSQL = New Str(SQL)
        p_sDefaultMsg = New Str(sMsg)
        Me.oNameCtl = oNameCtl
    End Sub

    ''' <summary>
    ''' Delegate form: delCheckFunc receives the control and the message text and returns whether
    ''' the value passes.
    ''' </summary>
    Public Sub New(ByVal octl As IBaseCtl, ByVal delCheckFunc As del_CCheck_CheckFunc, Optional ByVal sMsg As String = pC_sDefaultMsg, Optional ByVal oNameCtl As IBaseCtl = Nothing)
        p_oCtl = octl
        p_delCheckFunc = delCheckFunc
        p_sDefaultMsg = New Str(sMsg)
        Me.oNameCtl = oNameCtl
    End Sub

    Property sDefaultMsg() As String
        Get
            Return p_sDefaultMsg
        End Get

        Set(ByVal Value As String)
            p_sDefaultMsg = Value
        End Set
    End Property


    Property SQL() As Str
        Get
            Return p_sSQL
        End Get
        Set(ByVal Value As Str)
            p_sSQL = Value
        End Set
    End Property

    Property oCtl() As IBaseCtl
        Get
            Return p_oCtl
        End Get
        Set(ByVal Value As IBaseCtl)
            p_oCtl = Value
        End Set
    End Property
    Property delCheckFunc() As del_CCheck_CheckFunc
        Get
            Return p_delCheckFunc
        End Get
        Set(ByVal Value As del_CCheck_CheckFunc)
            p_delCheckFunc = Value
        End Set
    End Property

    Public Function Check() As Boolean
        Dim bCancel As Boolean
        ' wsMsg starts as the default message, so a failing delegate or handler that leaves it
        ' unchanged still reports the default text.
        Dim wsMsg As String = p_sDefaultMsg
        ' Cleared first, so after a successful check sMsg is empty.
        sMsg = ""
        Dim ws_SQL As Str
        ' The lookup runs only when SQL.IsSP is False; otherwise Check goes straight to the
        ' delegate.
        If SQL.IsSP = False Then
            ws_SQL = New Str(SQL)
            If InStr(SQL, "[CODE]") > 0 Then
                Dim sCode As Str = oCtl.sBufferValue
                ' Single quotes in the code are doubled so the value stays inside a quoted SQL
                ' literal; for example, ab'c becomes ab''c.
                If Not IsNothing(sCode) AndAlso InStr(sCode, "'") > 0 Then
                    sCode = Replace(sCode, "'", "''")
                End If
                ws_SQL = ws_SQL.Replace("[CODE]", sCode)
            End If
            If CApp.DB.GetRecord(ws_SQL) Then
                ' On a hit, the name control is filled from a column named 名称 if the row has one,
                ' and otherwise from the first column.
                If Not oNameCtl Is Nothing Then
                    If CApp.DB.ColsContainsColumn("名称") Then
                        oNameCtl.sBufferValue = CApp.Cols("名称").Str
                    Else
                        oNameCtl.sBufferValue = CApp.DB(0).Str
                    End If
                End If
            Else
                ' On a miss, the name control is blanked and Check fails with the default message
                ' without running the delegate or the event.
                If Not oNameCtl Is Nothing Then
                    oNameCtl.sBufferValue = ""
                End If
                sMsg = sDefaultMsg
                Return False
            End If
        End If
        ' A False result from the delegate stops the check before the event is raised.
        If Not IsNothing(delCheckFunc) Then
            Dim bRet As Boolean = delCheckFunc.Invoke(oCtl, wsMsg)
            If bRet = False Then
                sMsg = wsMsg
                Return False
            End If
        End If

        ' Reset before raising the event, so handlers that do nothing let the check pass.
        bCancel = False
        OnCheck(bCancel, wsMsg)
        If bCancel Then
            sMsg = wsMsg
            Return False
        End If
        Return True

    End Function

End Class
