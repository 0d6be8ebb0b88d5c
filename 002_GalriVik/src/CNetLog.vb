''' <summary>
''' Defines the serializable messages passed between the programs: CNetBaseCls carries a service ID
''' and a payload, and most services have a request class and a matching Rcv reply class. CNetLog
''' gathers one log entry's context when it is constructed. SendLog then runs SendLog_thread, either
''' directly or on a pool thread through a delegate whose pending result is tracked in
''' CApp.oThreadRes. SendLog_thread picks a route by CApp.eSystemID: clients send the entry over
''' CSocket, Server and JobServer pass it over IPC remoting to ILogService, and the log server
''' writes it to the DB, a text file, the event log and mail according to its level. CApp.oLogDB,
''' the text file and the remoting channel are shared, so each is written under a lock.
''' </summary>
<System.Serializable()> Public Class CNetBaseCls
    ''' <summary>
    ''' Tells the receiver how to read oData; SendLog_thread sets Log here and puts the CNetLog
    ''' itself in oData.
    ''' </summary>
    Public sServiceID As enum_NetServiceID
    Public oData As Object
    ''' <summary>
    ''' Members take values by position from 0 (Terminate = 0, Close = 1, Geocode = 2), and each
    ''' request is followed by its Rcv reply, so inserting a member shifts the value of every later
    ''' one.
    ''' </summary>
    Public Enum enum_NetServiceID
        Terminate
        Close
        Geocode
        GeocodeRcv
        Map
        MapRcv
        GetDBData
        GetDBDataRcv
        DBUpd
        DBUpdRcv
        Report
        ReportRcv
        Job
        JobRcv
        Log
        LogRcv
    End Enum
End Class
<System.Serializable()> Public Class CNetGeocode
    Public sAddress As String
End Class
<System.Serializable()> Public Class CNetGeocodeRcv
    Public dLatitude As Double
    Public dLongitude As Double
End Class
<System.Serializable()> Public Class CNetMap
    Public sTokuisakiCD As String
End Class
<System.Serializable()> Public Class CNetMapRcv
    Public sUrl As String
End Class
<System.Serializable()> Public Class CNetGetDBData
    Public sSql() As String
End Class
<System.Serializable()> Public Class CNetGetDBDataRcv
    ''' <summary>
    ''' DataTable is one of the few outside types that CNetBinder lets a received message contain,
    ''' so this reply can be deserialized.
    ''' </summary>
    Public oData() As DataTable
End Class
<System.Serializable()> Public Class CNetDBUpd
    Public sSql() As String
End Class
<System.Serializable()> Public Class CNetDBUpdRcv
    Public bRet() As Boolean
End Class
<System.Serializable()> Public Class CNetReport
    Public sRepotID As String
End Class
<System.Serializable()> Public Class CNetReportRcv
    Public bRet As Boolean
    Public sErrMsg As String
End Class
<System.Serializable()> Public Class CNetJob
    Public sJobID As String
End Class
<System.Serializable()> Public Class CNetJobRcv
    Public bRet As Boolean
    Public sErrMsg As String
End Class
<System.Serializable()> Public Class CNetLogRcv
    Public bRet As Boolean
End Class

<System.Serializable()> Public Class CNetLog
    Public sCompanyID As String
    Public sSystemID As String
    Public sProgramID As String
    Public sProgramVer As String
    Public sMsg As String
    Public sOsVer As String
    Public sOsUser As String
    Public sComputerName As String
    Public sFrameworkVer As String
    Public sCallStack As String
    Public sErrSource As String
    Public sErrMessage As String
    ''' <summary>
    ''' The constructor always overwrites this default with its level argument.
    ''' </summary>
    Public eLogLevel As enum_LogLevel = enum_LogLevel.Error_enum
    Public sPrevSql As String
    Public sYMDHMS As String
    ''' <summary>
    ''' A parameterless delegate so SendLog_thread can be started on a pool thread with BeginInvoke.
    ''' </summary>
    Private Delegate Sub del_sendlog()
    Public Sub SendLog()
        ' With no tracker there is nothing to register an asynchronous call in, so the entry is
        ' sent on the caller's thread.
        If IsNothing(CApp.oThreadRes) Then
            '非同期クラスが用意されていない場合、
            'シンプルにログを同期で送信
            SendLog_thread()
            Exit Sub
        End If

        'ログを非同期で書く
        Dim oDel As del_sendlog
        Dim oRes As IAsyncResult

        ' Check, BeginInvoke and Add run under the same lock that SendLogCallBack takes to Remove,
        ' so a pending result is added before its callback can remove it.
        SyncLock CApp.oThreadRes
            oDel = New del_sendlog(AddressOf SendLog_thread)
            If CApp.oThreadRes.Check() = False Then
                'もうログ書き込みに使えるスレッドがいない（落ちました？）場合同期で書く
                SendLog_thread()
                Exit Sub
            End If

            ' The delegate is passed as AsyncState, because SendLogCallBack needs that same
            ' instance to call EndInvoke.
            oRes = oDel.BeginInvoke(AddressOf SendLogCallBack, oDel)
            CApp.oThreadRes.Add(oRes)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Runs on the pool thread once SendLog_thread finishes; EndInvoke rethrows any exception
    ''' SendLog_thread raised, and it is dropped here so a failed send cannot end the thread.
    ''' </summary>
    Public Sub SendLogCallBack(ByVal ar As System.IAsyncResult)
        If IsNothing(CApp.oThreadRes) _
             Then Exit Sub

        Dim oDel As del_sendlog

        SyncLock CApp.oThreadRes
            oDel = CType(ar.AsyncState, del_sendlog)
            Try
                oDel.EndInvoke(ar)
            Catch ex As Exception
                'サーバと接続できないログは捨てる（スレッドで落ちないようにする）
            End Try
            ' Removal marks this send as done in the tracker.
            CApp.oThreadRes.Remove(ar)
        End SyncLock
    End Sub

    Public Sub SendLog_thread()
        ' Only the Client branch lets a connect or send failure reach the caller; on the
        ' asynchronous path SendLogCallBack swallows it, but a synchronous call gets the
        ' exception.
        If CApp.eSystemID = CApp.enum_SystemID.Client Then
            Dim oNetClass As New CNetBaseCls
            oNetClass.sServiceID = CNetBaseCls.enum_NetServiceID.Log
            ' The entry itself is the payload, which is why CNetLog is marked Serializable.
            oNetClass.oData = Me

            Dim oSock As New CSocket
            ' CInt throws if SLSERVER_PORT is not numeric.
            oSock.connect(CApp.oProperty("SLSERVER_NAME"), CInt(CApp.oProperty("SLSERVER_PORT")))
            oSock.sendData(oNetClass)
        ElseIf CApp.eSystemID = CApp.enum_SystemID.DirectClient Then
            Dim oNetClass As New CNetBaseCls
            oNetClass.sServiceID = CNetBaseCls.enum_NetServiceID.Log
            oNetClass.oData = Me

            Try
                Dim oSock As New CSocket
                oSock.connect(CApp.oProperty("SLSERVER_NAME"), CInt(CApp.oProperty("SLSERVER_PORT")))
                oSock.sendData(oNetClass)
            Catch ex As Exception
                'サーバと接続できないのでエラーで落ちないようにする
            End Try
        ElseIf CApp.eSystemID = CApp.enum_SystemID.Server _
        Or CApp.eSystemID = CApp.enum_SystemID.JobServer Then
            ' Server and JobServer forward the entry to a local log service over .NET Remoting
            ' IPC.
            Dim oObj As ILogService

            ' One thread at a time, so that messages sent together register the channel once.
            SyncLock GetType(ILogService)
                ' The test counts every registered channel, so any existing channel, IPC or not,
                ' skips registration.
                If System.Runtime.Remoting.Channels.ChannelServices.RegisteredChannels.Length = 0 Then
                    Dim ipcChannel As New System.Runtime.Remoting.Channels.Ipc.IpcClientChannel
                    ' Mono's IPC channel (a Unix socket) cannot be secured, so security is asked for on .NET only.
                    System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(ipcChannel, Type.GetType("Mono.Runtime") Is Nothing)
                End If
            End SyncLock

            oObj = CType(Activator.GetObject( _
            GetType(ILogService), _
            "ipc://" & CApp.oProperty("IPCPORTNAME") & "/" _
            & CApp.oProperty("REMOTINGSERVICENAME")), _
            ILogService)

            ' CNetLog is Serializable and not MarshalByRefObject, so the service receives a copy
            ' of this entry.
            oObj.WriteLog(Me)
        ElseIf CApp.eSystemID = CApp.enum_SystemID.LogServer Then
            ' Every level goes to the DB and the text file; Critical and Error also go to the
            ' event log, and only Critical sends mail. A value outside the enum writes nothing.
            Select Case Me.eLogLevel
                Case enum_LogLevel.Critical
                    writeDB()
                    writeText()
                    writeEventLog()
                    writeMail()
                Case enum_LogLevel.Error_enum
                    writeDB()
                    writeText()
                    writeEventLog()
                Case enum_LogLevel.Warning
                    writeDB()
                    writeText()
                Case enum_LogLevel.Info
                    writeDB()
                    writeText()
                Case enum_LogLevel.Trace
                    writeDB()
                    writeText()
                Case Else
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Inserts the entry as one row of the ログ table inside a transaction. Its failures are reported
    ''' through a new CNetLog's writeEventLog and writeText only, never writeDB, so a failing DB
    ''' cannot recurse into itself.
    ''' </summary>
    Private Sub writeDB()
        'DB書き込みエラーが発生している場合、
        'DBへ書き込まない（ループ回避）
        If IsNothing(CApp.oLogDB) Then Exit Sub
        If CApp.oLogDB.bHasErrors = True Then Exit Sub

        ' The sequence fetch and the transaction share one connection, so concurrent entries are
        ' serialized here.
        SyncLock CApp.oLogDB

            Dim bRet As Boolean

            'システム日付を出すためDB作成
            Dim wDate As New Str(CApp.oLogDB.getSysDate("YYYYMMDD"))

            Dim sSql As New Str

            Dim sSeq As String = CSeq.GetSeq("ログSEQ", "", CApp.oLogDB)
            ' A blank sequence value is treated as a failure, and no row is written.
            If Str.IsSP(sSeq) Then
                Dim oErrLog As New CNetLog(enum_LogLevel.Error_enum, "ログの連番取得に失敗しました")
                oErrLog.writeEventLog()
                oErrLog.writeText()
                oErrLog = Nothing
                Exit Sub
            End If

            CApp.oLogDB.BeginTS()

            Dim oSql As New CSql
            oSql.InitIns("ログ", CSql.enum_InsMode.INSERT)
            oSql.AddIns("ログ連番", sSeq)
            oSql.AddIns("会社コード", Me.sCompanyID)
            oSql.AddIns("システムID", Me.sSystemID)
            oSql.AddIns("プログラムID", Me.sProgramID)
            oSql.AddIns("プログラムVER", Me.sProgramVer)
            oSql.AddIns("メッセージ", Me.sMsg)
            oSql.AddIns("OSVER", Me.sOsVer)
            oSql.AddIns("OSUSER", Me.sOsUser)
            oSql.AddIns("コンピュータ名", Me.sComputerName)
            oSql.AddIns("フレームワークVER", Me.sFrameworkVer)
            oSql.AddIns("コールスタック", Me.sCallStack)
            oSql.AddIns("エラーソース", Me.sErrSource)
            oSql.AddIns("エラーメッセージ", Me.sErrMessage)
            oSql.AddIns("ログレベル", CEnum.getMemberName(Me.eLogLevel.GetType(), CInt(Me.eLogLevel)))
            oSql.AddIns("SQL文", Me.sPrevSql)
            ' sYMDHMS was set in the constructor, so the row records when the entry was created,
            ' not when it was inserted.
            oSql.AddIns("ログ日時", sYMDHMS)
            sSql = oSql.getSql

            bRet = CApp.oLogDB.Execute(sSql)

            ' Rollback before reporting, so the connection is not left inside an open transaction.
            If bRet = False Then
                CApp.oLogDB.RollBackTS()

                Dim oErrLog As New CNetLog(enum_LogLevel.Error_enum, "ログの書き込みに失敗しました。")
                oErrLog.writeEventLog()
                oErrLog.writeText()
                oErrLog = Nothing
                Exit Sub
            End If

            CApp.oLogDB.CommitTS()

        End SyncLock

    End Sub

    ''' <summary>
    ''' Appends the entry as one comma-joined line to the file named by the ログファイル property; a blank
    ''' property turns text logging off.
    ''' </summary>
    Private Sub writeText()
        Dim sPath As New Str(CApp.oProperty("ログファイル"))
        If Str.IsSP(sPath) Then Exit Sub

        ' A value like "logs\a.csv" becomes CApp.ExePath & "\logs\a.csv", while "D:\a.csv" and
        ' other rooted paths are kept as they are.
        If sPath.Regexp("[A-Za-z]:\\") = False And Not IO.Path.IsPathRooted(sPath) Then
            sPath = CApp.ExePath & "\" & sPath
        End If

        Dim aData() As String  '書き込むデータ
        Dim i As Integer = 0   '要素数
        ' Fields are added one by one in column order, from the time through the call stack, 15 in
        ' all. The last ReDim adds a 16th, empty element, so each line ends with a comma.
        ReDim Preserve aData(i)
        aData(i) = Me.sYMDHMS
        i += 1
        ReDim Preserve aData(i)
        aData(i) = CEnum.getMemberName(Me.eLogLevel.GetType, CInt(Me.eLogLevel))
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sMsg
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sCompanyID
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sSystemID
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sProgramID
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sProgramVer
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sOsVer
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sOsUser
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sComputerName
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sFrameworkVer
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sErrSource
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sErrMessage
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sPrevSql
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sCallStack
        i += 1
        ReDim Preserve aData(i)
        Dim csv As String = Join(aData, ",")
        csv = Str.DelCRLF(csv)
        ' The single vbCrLf is appended after DelCRLF, so it ends the line.
        csv &= vbCrLf

        ' One entry at a time, so that entries written together each reach the file.
        SyncLock GetType(CNetLog)
            ' The append flag creates the file if it is missing. The lock is on the CNetLog type,
            ' so it covers every instance in the process.
            My.Computer.FileSystem.WriteAllText(sPath, csv, True)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Writes a shorter summary under the SLLOGSERVER source. Critical and Error map to Error
    ''' entries, Warning to Warning, and Info and Trace to Information.
    ''' </summary>
    Private Sub writeEventLog()
        Dim oEventLog As New CEventLog("SLLOGSERVER")

        Dim aData() As String
        Dim i As Integer = 0   '要素数
        ReDim Preserve aData(i)
        aData(i) = CEnum.getMemberName(Me.eLogLevel.GetType, CInt(Me.eLogLevel))
        i += 1
        ReDim Preserve aData(i)
        aData(i) = Me.sMsg
        i += 1
        ReDim Preserve aData(i)
        aData(i) = "CompID=" & Me.sCompanyID
        i += 1
        ReDim Preserve aData(i)
        aData(i) = "ProgID=" & Me.sProgramID
        i += 1
        ReDim Preserve aData(i)
        aData(i) = "ErrSrc=" & Me.sErrSource
        i += 1
        ReDim Preserve aData(i)
        aData(i) = "ErrMsg=" & Me.sErrMessage
        i += 1
        ' As in writeText, the final ReDim leaves an empty last element, so the joined text ends
        ' with a comma.
        ReDim Preserve aData(i)

        Dim csv As String = Join(aData, ",")

        Select Case Me.eLogLevel
            Case enum_LogLevel.Critical
                oEventLog.WriteLog(csv, EventLogEntryType.Error)
            Case enum_LogLevel.Error_enum
                oEventLog.WriteLog(csv, EventLogEntryType.Error)
            Case enum_LogLevel.Warning
                oEventLog.WriteLog(csv, EventLogEntryType.Warning)
            Case enum_LogLevel.Info
                oEventLog.WriteLog(csv, EventLogEntryType.Information)
            Case enum_LogLevel.Trace
                oEventLog.WriteLog(csv, EventLogEntryType.Information)
        End Select
    End Sub

    ''' <summary>
    ''' Called only for Critical, and last, so the DB, text and event-log writes are already done if
    ''' sending fails.
    ''' </summary>
    Private Sub writeMail()
        '管理者メールが記録されていない場合、メール処理はしない
        Dim sAdminMailAddress As New Str(CApp.oProperty("管理者メール"))
        If Str.IsSP(sAdminMailAddress) Then Exit Sub

        Dim sbMailBody As New Str
        sbMailBody.AddwithCr(Me.sMsg)
        sbMailBody.AddwithCr("ErrSrc=" & Me.sErrSource)
        sbMailBody.AddwithCr("ErrMsg=" & Me.sErrMessage)
        sbMailBody.AddwithCr(Me.sCallStack)

        Dim oMail As New System.Net.Mail.MailMessage()

        '送信元メールアドレス
        oMail.From = New System.Net.Mail.MailAddress(CApp.oProperty("警告メールFROMアドレス"))

        ' 送信先メールアドレスを複数指定
        Dim strMail() As String = Split(CApp.oProperty("管理者メール"), ";")

        For Cnt As Integer = 0 To strMail.Length - 1
            oMail.To.Add(New System.Net.Mail.MailAddress(strMail(Cnt)))
        Next

        oMail.Subject = CApp.oProperty("警告メールサブジェクト")
        oMail.Body = sbMailBody

        oMail.IsBodyHtml = False

        ' メールの送信
        Dim smtp As New System.Net.Mail.SmtpClient(CApp.oProperty("メールサーバ"))
        ' Sends synchronously; an SMTP failure propagates out of SendLog_thread.
        smtp.Send(oMail)
    End Sub

    ''' <summary>
    ''' Captures all context at creation, so the entry reflects the creating thread and process even
    ''' if it is written later on another thread or machine.
    ''' </summary>
    Public Sub New(ByVal weLogLevel As enum_LogLevel, Optional ByVal wsMsg As String = "", Optional ByVal e As Exception = Nothing)
        Me.eLogLevel = weLogLevel
        Me.sSystemID = CEnum.getMemberName(CApp.eSystemID.GetType, CApp.eSystemID)
        ' Blank values fall back to "Unknown" here and "CorpUnknown" for the company, so these
        ' columns are never blank.
        If Str.IsSP(Me.sSystemID) Then Me.sSystemID = "Unknown"
        Me.sProgramID = CApp.ExeFullName
        Me.sProgramVer = CApp.ExeVerion
        Me.sMsg = wsMsg
        If IsNothing(e) = False Then
            Me.sErrSource = e.Source
            Me.sErrMessage = e.Message
        End If

        '会社IDを取得
        Me.sCompanyID = CApp.oProperty("COMPANYID")
        If Str.IsSP(Me.sCompanyID) Then Me.sCompanyID = "CorpUnknown"

        Me.sOsVer = CApp.OSVertion()
        Me.sOsUser = CApp.OSUser()
        Me.sComputerName = CApp.ComputerName()
        Me.sFrameworkVer = CApp.FrameworkVersion()

        Dim sCallStackWk As New Str
        ' Skipping 1 frame leaves out this constructor; True requests file and line info, which is
        ' empty or 0 for frames without symbols.
        Dim st As New StackTrace(1, True)
        For Each f As StackFrame In st.GetFrames()
            sCallStackWk.Add(f.GetMethod.DeclaringType.FullName & "(" & f.GetFileName() & "," & f.GetFileLineNumber() & ")=" & f.GetMethod.Name & vbCrLf)
        Next
        Me.sCallStack = sCallStackWk

        Me.sPrevSql = ""
        If IsNothing(CApp.DB) = False Then
            ' Records the last SQL run on the main DB, which helps trace the statement behind an
            ' error.
            Me.sPrevSql = CApp.DB.GetPrevSql
        End If

        '日付の設定
        If IsNothing(CApp.oLogDB) Then
            sYMDHMS = CDates.Now("yyyyMMdd HHmmss")
        Else
            sYMDHMS = CApp.oLogDB.getSysDate("YYYYMMDD_HH24MISS")
        End If
    End Sub

    ''' <summary>
    ''' Values run from Critical = 0 to Trace = 4, so a smaller value is more severe.
    ''' </summary>
    Public Enum enum_LogLevel
        Critical
        Error_enum
        Warning
        Info
        Trace
    End Enum

End Class
