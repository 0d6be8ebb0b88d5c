Imports System.Threading

'''<summary>L6 メッセージとログ、L7 ソケット。受け手はログサーバの代替（stubs/LogServer）</summary>
<Collection("DB")>
Public Class LogTests
    Public Sub New()
        ' Clears dialogs captured by earlier tests and makes sure the database is initialised.
        Screen.Watch()
    End Sub

    Private Shared Function LogRow(ByVal sMsg As String) As String
        ' Log rows are written asynchronously, so this polls up to 50 times at 200 ms (about 10
        ' seconds). It returns Nothing on timeout so the assertion shows the mismatch. The message
        ' is pasted into the SQL, so it must not contain a quote.
        For i As Integer = 1 To 50
            Dim s As String = Screen.Scalar("SELECT システムID || ':' || ログレベル FROM ログ WHERE メッセージ = '" & sMsg & "'")
            If s IsNot Nothing Then Return s
            Thread.Sleep(200)
        Next
        Return Nothing
    End Function

    Private Shared Function LogFile(ByVal sDir As String) As String
        ' The file name comes from the ログファイル property. An absent file reads as empty, so Contains
        ' checks fail instead of throwing.
        Dim sFile As String = IO.Path.Combine(sDir, CApp.oProperty("ログファイル"))
        Return If(IO.File.Exists(sFile), IO.File.ReadAllText(sFile), "")
    End Function

    '''<summary>README の手順で作られたログサーバの代替を起動し、受け付けるまで待つ</summary>
    Private Shared Function StartLogServer() As Process
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test output folder until the solution file is found. The trailing slash
        ' is trimmed so that GetDirectoryName goes up one level each time.
        Do Until IO.File.Exists(IO.Path.Combine(sDir, "KSMSE.slnx"))
            sDir = IO.Path.GetDirectoryName(sDir.TrimEnd("/"c))
        Loop
        Dim sExe As String = IO.Path.Combine(sDir, "stubs/LogServer/bin/Debug/net48/LogServer.exe")
        ' The stub runs under mono. Its working directory is the exe folder, where LogFile later
        ' looks for its log file.
        Dim oInfo As New ProcessStartInfo("mono", sExe) With {.UseShellExecute = False, .WorkingDirectory = IO.Path.GetDirectoryName(sExe)}
        Dim oProc As Process = Process.Start(oInfo)
        ' Retries a plain connect up to 100 times at 200 ms until the port accepts. The connection
        ' is closed at once, since only readiness matters.
        For i As Integer = 1 To 100
            Try
                Using oTcp As New Net.Sockets.TcpClient("127.0.0.1", CInt(CApp.oProperty("SLSERVER_PORT")))
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Thread.Sleep(200)
            End Try
        Next
        Return oProc
    End Function

    <Fact>
    Public Sub CmnMsgDlg_ShowsTheMessageAndItsDetails()
        ' The dialog is built from a CErr; its title, message and detail sections are checked
        ' without user interaction.
        Using oDlg As New CmnMsgDlg(New CErr(New Str("テストの誤り")))
            oDlg.Show()
            Assert.Equal("エラー情報", oDlg.Title)
            Assert.Equal("テストの誤り", oDlg.Msg)
            Assert.Contains("[メッセージ]", oDlg.Detail)
            Assert.Contains("テストの誤り", oDlg.Detail)
            Assert.Contains("[プログラム]", oDlg.Detail)
        End Using
    End Sub

    <Fact>
    Public Sub Messages_ReachTheLogServerOverSocketAndIpc()
        ' A GUID suffix makes each message unique, so LogRow finds only this run's row.
        Dim sDirect As String = "direct " & Guid.NewGuid().ToString()
        Dim sServer As String = "server " & Guid.NewGuid().ToString()
        Dim sClient As String = "client " & Guid.NewGuid().ToString()
        Using oProc As Process = StartLogServer()
            Try
                CMsg.Warning(sDirect)
                Assert.Equal("DirectClient:Warning", LogRow(sDirect))
                ' In DirectClient mode the warning is logged with that system ID and also shown as
                ' a dialog titled 警告.
                Assert.Contains("警告:" & sDirect, Screen.oDialogs)

                ' Clears the remoting channels registered by earlier calls in this process, so the
                ' Server-mode path starts with none.
                For Each oChannel In Runtime.Remoting.Channels.ChannelServices.RegisteredChannels
                    Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(oChannel)
                Next
                CApp.eSystemID = CApp.enum_SystemID.Server
                Try
                    ' SendLog_thread is called directly, so this Error_enum message is sent on the
                    ' test thread.
                    Call New CNetLog(CNetLog.enum_LogLevel.Error_enum, sServer).SendLog_thread()
                    CMsg.Info(sServer & " 1")
                    CMsg.Info(sServer & " 2")
                    Assert.Equal({"Server:Info", "Server:Info"}, {LogRow(sServer & " 1"), LogRow(sServer & " 2")})
                Finally
                    ' The system ID is restored in Finally so later tests run as DirectClient even
                    ' if a call throws.
                    CApp.eSystemID = CApp.enum_SystemID.DirectClient
                End Try
                Assert.Equal("Server:Error_enum", LogRow(sServer))

                Dim oDB As IDB = CApp.DB, oLog As IDB = CApp.oLogDB, oProp = CApp.oProperty
                Try
                    ' The DB handles and properties are saved and then cleared, so Init(Client)
                    ' builds its own. The DBSERVICE value shows that the client configuration was
                    ' loaded.
                    CApp.DB = Nothing : CApp.oLogDB = Nothing
                    Assert.True(CApp.Init(CApp.enum_SystemID.Client))
                    Assert.Equal("ksmse", CApp.oProperty("DBSERVICE"))
                    CMsg.Warning(sClient)
                Finally
                    ' Everything Init replaced is put back, so the remaining tests keep the
                    ' original connections and properties.
                    CApp.DB = oDB : CApp.oLogDB = oLog : CApp.eSystemID = CApp.enum_SystemID.DirectClient : CApp.oProperty = oProp
                End Try
                Assert.Equal("Client:Warning", LogRow(sClient))
                ' The stub's folder comes from its exe path in the start arguments. Its file must
                ' hold the DirectClient and Server entries.
                Dim sText As String = LogFile(IO.Path.GetDirectoryName(oProc.StartInfo.Arguments))
                Assert.Contains(",Warning," & sDirect & ",", sText)
                Assert.Contains(",Error_enum," & sServer & ",", sText)
            Finally
                ' Killing the stub and waiting for it to exit frees the port for later tests.
                oProc.Kill()
                oProc.WaitForExit()
            End Try
        End Using
        ' With the stub stopped, sending must not throw out of the test.
        Call New CNetLog(CNetLog.enum_LogLevel.Info, "no server").SendLog_thread()
    End Sub

    <Fact>
    Public Sub LogServerMode_WritesTheTableAndTheFile()
        Dim sMsg As String = "logserver " & Guid.NewGuid().ToString()
        Dim oLogDB As IDB = CApp.oLogDB
        CApp.eSystemID = CApp.enum_SystemID.LogServer
        ' In LogServer mode the log DB is pointed at the main connection, so the row goes to the
        ' same table that LogRow reads.
        CApp.oLogDB = CApp.DB
        Try
            Call New CNetLog(CNetLog.enum_LogLevel.Info, sMsg).SendLog_thread()
        Finally
            CApp.eSystemID = CApp.enum_SystemID.DirectClient
            CApp.oLogDB = oLogDB
        End Try
        Assert.Equal("LogServer:Info", LogRow(sMsg))
        Assert.Contains(",Info," & sMsg & ",", LogFile(CApp.ExePath()))
        ' The stored call stack begins with this test class.
        Assert.StartsWith("KSMSE.Tests.LogTests(", Screen.Scalar("SELECT コールスタック FROM ログ WHERE メッセージ = '" & sMsg & "'"))

        CApp.eSystemID = CApp.enum_SystemID.LogServer
        ' With no log DB, LogServer mode can only write the file.
        CApp.oLogDB = Nothing
        ' The barrier holds all 20 tasks until each has arrived, so their writes start together.
        ' LongRunning gives each task its own thread; otherwise tasks queued on a small thread
        ' pool could leave the barrier waiting forever.
        Dim oStart As New Barrier(20)
        Try
            Tasks.Task.WaitAll(Enumerable.Range(1, 20).Select(Function(i) Tasks.Task.Factory.StartNew(
                Sub()
                    oStart.SignalAndWait()
                    Call New CNetLog(CNetLog.enum_LogLevel.Info, sMsg & " no DB " & i).SendLog_thread()
                End Sub, Tasks.TaskCreationOptions.LongRunning)).ToArray())
        Finally
            CApp.eSystemID = CApp.enum_SystemID.DirectClient
            CApp.oLogDB = oLogDB
        End Try
        For i As Integer = 1 To 20
            ' Every one of the 20 lines must be in the file, so concurrent writes must not lose
            ' entries.
            Assert.Contains(",Info," & sMsg & " no DB " & i & ",", LogFile(CApp.ExePath()))
        Next
    End Sub

    <Fact>
    Public Sub CSocket_SendsAndReceivesObjectsBothWays()
        Dim oTable As New DataTable
        oTable.Columns.Add("コード")
        oTable.Columns.Add("名称")
        ' 10000 rows with GUID names make the payload large enough to span many socket reads.
        For i As Integer = 1 To 10000
            oTable.Rows.Add(i.ToString(), "名称" & Guid.NewGuid().ToString())
        Next
        Dim oListener As New CSocket
        oListener.Listen(50199)
        Dim oClient As New CSocket
        oClient.connect("localhost", 50199)
        ' Connect comes before Accept; the listener queues the connection until Accept takes it.
        Dim oServer As CSocket = oListener.Accept()
        ' Sending runs on another task so the receiver can drain the socket while the large
        ' message is written; otherwise both sides could block.
        Dim oSend = Tasks.Task.Run(Sub()
                                       oClient.sendData(New CNetBaseCls With {.sServiceID = CNetBaseCls.enum_NetServiceID.GetDBDataRcv, .oData = New CNetGetDBDataRcv With {.oData = {oTable}}})
                                       oClient.sendData(New CNetBaseCls With {.sServiceID = CNetBaseCls.enum_NetServiceID.Job, .oData = "一つ目"})
                                   End Sub)
        Dim oGot As CNetBaseCls = oServer.getObjData()
        ' Both objects arrive whole and in order, starting with the table message.
        Assert.Equal(10000, CType(oGot.oData, CNetGetDBDataRcv).oData(0).Rows.Count)
        oGot = oServer.getObjData()
        Assert.Equal(CNetBaseCls.enum_NetServiceID.Job, oGot.sServiceID)
        Assert.Equal("一つ目", oGot.oData)
        ' The sending task must have finished within five seconds.
        Assert.True(oSend.Wait(5000))

        Dim oDone As New ManualResetEvent(False)
        Dim oAsync As Object = Nothing
        ' The callback stores the received object and signals, so the test thread can wait with a
        ' timeout.
        oServer.BeginReceive(Sub(s, o)
                                 oAsync = o
                                 oDone.Set()
                             End Sub)
        oClient.sendData(New CNetBaseCls With {.sServiceID = CNetBaseCls.enum_NetServiceID.Log, .oData = oTable})
        Assert.True(oDone.WaitOne(5000))
        ' The last row is compared, which shows the whole table arrived through the asynchronous
        ' path.
        Assert.Equal(oTable.Rows(9999)("名称"), CType(CType(oAsync, CNetBaseCls).oData, DataTable).Rows(9999)("名称"))
        ' A type that no message is made of is not built from received data.
        oClient.sendData(New CNetBaseCls With {.oData = New List(Of String) From {"a"}})
        ' getObjData throws SerializationException for this payload.
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Function() oServer.getObjData())
        ' Both ends and the listener are closed so port 50199 can be reused.
        oClient.Close()
        oServer.Close()
        oListener.Close()
    End Sub
End Class
