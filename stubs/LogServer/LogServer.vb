' Stand-in for the log server, another program of the system that is not in this repository. It
' receives the CNetLog entries that programs send, over CSocket on SLSERVER_PORT (Client and
' DirectClient) and as ILogService over IPC remoting at ipc://IPCPORTNAME/REMOTINGSERVICENAME
' (Server and JobServer), and writes each one through the library's own LogServer mode: the ログ
' table, the text file named by ログファイル and the event log.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc

Module MainModule
    Sub Main()
        If Not CApp.Init(CApp.enum_SystemID.LogServer, CApp.enum_DBType.PostgreSQL) Then Return
        ChannelServices.RegisterChannel(New IpcServerChannel(CApp.oProperty("IPCPORTNAME")), False)
        RemotingConfiguration.RegisterWellKnownServiceType(GetType(LogService), CApp.oProperty("REMOTINGSERVICENAME"), WellKnownObjectMode.Singleton)

        Dim oListener As New CSocket
        oListener.Listen(CInt(CApp.oProperty("SLSERVER_PORT")))
        Console.WriteLine("LogServer: listening on " & CApp.oProperty("SLSERVER_PORT"))
        Do
            Dim oSock As CSocket = oListener.Accept()
            Try
                Dim oObj As CNetBaseCls = oSock.getObjData()
                If oObj.sServiceID = CNetBaseCls.enum_NetServiceID.Log Then LogService.Write(CType(oObj.oData, CNetLog))
            Catch ex As Exception
                Console.Error.WriteLine(ex)
            Finally
                oSock.Close()
            End Try
        Loop
    End Sub
End Module

'''<summary>The ILogService that Server and JobServer programs reach over IPC.</summary>
Public Class LogService
    Inherits MarshalByRefObject
    Implements ILogService

    Public Sub WriteLog(ByVal log As CNetLog) Implements ILogService.WriteLog
        Write(log)
    End Sub

    Public Shared Sub Write(ByVal log As CNetLog)
        SyncLock GetType(LogService)
            log.SendLog_thread()
        End SyncLock
    End Sub
End Class
