''' <summary>
''' Central place for user messages and logging. Warning, Errors, Critical and Info show a MsgBox or
''' a CmnMsgDlg only when CApp.eSystemID is Client or DirectClient, and each of them then sends a
''' CNetLog entry; Trace only logs and Question only asks. One shared slot holds a deferred message:
''' SetMsg stores text and level, DispMsg routes it to the matching reporter, and ClearMsg resets
''' it. The slot is shared by all callers, so a later SetMsg replaces an earlier message that was
''' not yet shown.
''' </summary>
Public Class CMsg
    '-------------------------------
    Public Enum Enum_ErrLevel
        Info        ' 情報
        Warning     ' 警告
        Error_enum        ' エラー
        Critical    ' 重大なエラー (end)
    End Enum

    '-------------------------------
    Public Enum Enum_DefultBtn
        Yes
        No
    End Enum


    ''' <summary>
    ''' Nothing until SetMsg is called, and again after ClearMsg.
    ''' </summary>
    Private Shared p_sCmnMsg As Str
    Private Shared p_eMsgLevel As Enum_ErrLevel

    Public Shared Sub Warning(ByRef msg As String)

        ' サーバでmsgboxは動作しないので、クライアント動作時だけ
        If CApp.eSystemID = CApp.enum_SystemID.Client Or CApp.eSystemID = CApp.enum_SystemID.DirectClient Then
            ' Each box in this class is preceded by CApp.NoWait.
            CApp.NoWait()
            MsgBox(msg, MsgBoxStyle.Exclamation, "警告")
        End If

        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Warning, msg, Nothing)
        oNetLog.SendLog()


    End Sub
    ' Publicものはすべてログは必ず出す
    Public Shared Sub Errors(ByRef msg As String)

        Dim oStrMsg As New Str()
        ' The text shown and logged includes the caller's message; the Exception overload below
        ' keeps only the fixed text and passes the exception itself to CErr and CNetLog.
        oStrMsg.Add("エラーが発生しました。保守担当者にメッセージの内容を連絡して下さい。" + vbCrLf)
        oStrMsg.Add("内容[" + msg + "]")
        ' サーバでmsgboxは動作しないので、クライアント動作時だけ'
        If (CApp.eSystemID = CApp.enum_SystemID.Client Or CApp.eSystemID = CApp.enum_SystemID.DirectClient) Then
            Dim oErr As New CErr(oStrMsg)
            CApp.NoWait()
            Dim oDialog As New CmnMsgDlg(oErr)

            oDialog.ShowDialog()
        End If

        ' Client builds send the log only after the dialog closes, since ShowDialog blocks until
        ' then.
        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Error_enum, oStrMsg, Nothing)
        oNetLog.SendLog()
    End Sub
    Public Shared Sub Errors(ByRef e As Exception)

        ' Exceptionによるエラー
        ' ただし 固定メッセージGで処理するので注意。

        Dim oStrMsg As New Str
        oStrMsg.Add("エラーが発生しました。保守担当者にメッセージの内容を連絡して下さい。")
        ' サーバでmsgboxは動作しないので、クライアント動作時だけ'
        If (CApp.eSystemID = CApp.enum_SystemID.Client Or CApp.eSystemID = CApp.enum_SystemID.DirectClient) Then
            Dim oErr As New CErr(e, oStrMsg)
            Dim oDialog As New CmnMsgDlg(oErr)
            CApp.NoWait()
            oDialog.ShowDialog()
        End If

        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Error_enum, oStrMsg, e)
        oNetLog.SendLog()
    End Sub

    '-------------------------------
    Public Shared Sub Critical(ByRef msg As String)

        '--------------------
        ' 問い合わせ番号が機能させていないので以下で対応

        Dim oStrMsg As New Str()
        oStrMsg.Add("重大なエラーが発生しました。強制終了します。" + vbCrLf)
        oStrMsg.Add("保守担当者にメッセージの内容を連絡して下さい。" + vbCrLf)
        oStrMsg.Add("内容 [ " + msg + "]")

        If (CApp.eSystemID = CApp.enum_SystemID.Client Or CApp.eSystemID = CApp.enum_SystemID.DirectClient) Then
            Dim oErr As New CErr(oStrMsg)

            ' Only the dialog title differs from Errors, and the log level is Critical.
            oErr.Title = "重大なエラー"
            Dim oDialog As New CmnMsgDlg(oErr)
            CApp.NoWait()
            oDialog.ShowDialog()
        End If

        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Critical, oStrMsg, Nothing)
        oNetLog.SendLog()
    End Sub
    Public Shared Sub Critical(ByRef e As Exception)

        ' Exceptionによるエラー
        ' ただし 固定メッセージGで処理するので注意。

        '--------------------
        ' 問い合わせ番号が機能させていないので以下で対応

        Dim oStrMsg As New Str
        oStrMsg.Add("重大なエラーが発生しました。強制終了します。" + vbCrLf)
        oStrMsg.Add("保守担当者にメッセージの内容を連絡して下さい。" + vbCrLf)

        If (CApp.eSystemID = CApp.enum_SystemID.Client Or CApp.eSystemID = CApp.enum_SystemID.DirectClient) Then

            Dim oErr As New CErr(e, oStrMsg)
            oErr.Title = "重大なエラー"
            Dim oDialog As New CmnMsgDlg(oErr)
            CApp.NoWait()
            oDialog.ShowDialog()
        End If

        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Critical, oStrMsg, e)
        oNetLog.SendLog()
    End Sub

    '=================================================================================

    '-------------------------------
    Public Shared Sub Info(ByRef msg As String)

        '-------------
        ' サーバでmsgboxは動作しないので、クライアント動作時だけ'
        If CApp.eSystemID = CApp.enum_SystemID.Client Or CApp.eSystemID = CApp.enum_SystemID.DirectClient Then
            CApp.NoWait()
            MsgBox(msg, MsgBoxStyle.Information, "情報")
        End If

        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Info, msg, Nothing)
        oNetLog.SendLog()
    End Sub

    Public Shared Sub Trace(ByVal msg As String)

        ' No box and no system check: a trace goes to the log alone.
        Dim oNetLog As New CNetLog(CNetLog.enum_LogLevel.Trace, msg, Nothing)
        oNetLog.SendLog()
    End Sub

    'Msgboxを流用してメッセージ確認用処理
    Public Shared Function Question(ByRef msg As String, Optional ByRef defaultbutton As Enum_DefultBtn = Enum_DefultBtn.Yes) As Boolean
        Dim iBtn As Integer
        If defaultbutton = Enum_DefultBtn.Yes Then
            iBtn = MsgBoxStyle.DefaultButton1
        Else
            ' Cancel is the default button.
            iBtn = MsgBoxStyle.DefaultButton2
        End If

        CApp.NoWait()
        Dim eAns As MsgBoxResult = MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.OkCancel + iBtn, "確認")
        If eAns = MsgBoxResult.Ok Then
            Return True
        Else
            Return False
        End If

    End Function

    'メッセージの登録 1件まで
    Public Shared Sub SetMsg(ByRef w_sBuff As String, Optional ByRef wi_eMsgLevel As Enum_ErrLevel = Enum_ErrLevel.Info)

        ' Overwrites any earlier stored message and level.
        p_sCmnMsg = New Str(w_sBuff)
        p_eMsgLevel = wi_eMsgLevel

    End Sub

    'メッセージの取得
    Public Shared Function GetMsg() As String

        ' Requires a prior SetMsg: before any SetMsg, or after ClearMsg, the field is Nothing and
        ' reading Val throws NullReferenceException.
        Return p_sCmnMsg.Val

    End Function

    'メッセージのクリア
    Public Shared Sub ClearMsg()

        p_sCmnMsg = Nothing
        p_eMsgLevel = Enum_ErrLevel.Info

    End Sub

    '入っているメッセージの表示
    Public Shared Sub DispMsg()

        ' With nothing stored this returns quietly. The message is not cleared after display, so a
        ' second DispMsg shows it again.
        If IsNothing(p_sCmnMsg) Then
            Return
        End If

        ' Dispatch follows the stored level; the Else branch sends any value outside the four
        ' members to Info.
        If Not p_sCmnMsg.IsSP() Then
            If p_eMsgLevel = Enum_ErrLevel.Info Then
                CMsg.Info(p_sCmnMsg)
            ElseIf p_eMsgLevel = Enum_ErrLevel.Warning Then
                CMsg.Warning(p_sCmnMsg)
            ElseIf p_eMsgLevel = Enum_ErrLevel.Error_enum Then
                CMsg.Errors(p_sCmnMsg)
            ElseIf p_eMsgLevel = Enum_ErrLevel.Critical Then
                CMsg.Critical(p_sCmnMsg)
            Else
                CMsg.Info(p_sCmnMsg)
            End If
        End If

    End Sub

End Class
