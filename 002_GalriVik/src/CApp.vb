Option Strict On

Imports System.Windows.Forms


''' <summary>
''' Holds process-wide shared state (the active database, a keyed set of databases, a separate log
''' connection, the loaded properties, the system kind and the current web page) next to helpers for
''' paths, processes and windows. Init fills DB, oLogDB and oProperty; until then they are Nothing.
''' </summary>
Public Class CApp

    ''' <summary>
    ''' Active connection behind DB and Cols. AddDB, SetDB and Init each replace it.
    ''' </summary>
    Private Shared p_oCDB As IDB
    ''' <summary>
    ''' Keyed set of connections. AddDB writes to it and SetDB reads from it to pick the active
    ''' connection.
    ''' </summary>
    Private Shared p_oCDBs As CDBs
    ''' <summary>
    ''' Connection used for logging. In LogServer mode Init makes it the same object as DB; in the
    ''' other database modes it is a second connection opened with the same settings.
    ''' </summary>
    Private Shared p_oLogDB As IDB

    Public Shared Property DB As IDB
        Get
            Return p_oCDB
        End Get
        Set(ByVal value As IDB)
            p_oCDB = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes whichever connection is active at the moment, so the same key can give a different
    ''' column object after AddDB or SetDB.
    ''' </summary>
    Public Shared Function Cols(ByVal sKey As String) As IDBCol
        Return p_oCDB(sKey)
    End Function

    ''' <summary>
    ''' Registers the connection and makes it active in one step. After AddDB("a", x), DB is x until
    ''' SetDB or another AddDB changes it.
    ''' </summary>
    Public Shared Sub AddDB(ByVal key As String, ByVal oDB As IDB)
        p_oCDBs.AddDB(key, oDB)
        DB = oDB
    End Sub

    ''' <summary>
    ''' Switches the active connection to one stored earlier by AddDB; the keyed set itself is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub SetDB(ByVal key As String)
        p_oCDB = p_oCDBs.GetDB(key)
    End Sub

    Public Shared Property oLogDB As IDB
        Get
            Return p_oLogDB
        End Get
        Set(ByVal value As IDB)
            p_oLogDB = value
        End Set
    End Property

    ''' <summary>
    ''' Used by CErr.SetDetail for the environment block of an error report, as are the three
    ''' functions below.
    ''' </summary>
    Public Shared Function OSVertion() As String
        Return Environment.OSVersion.ToString
    End Function

    Public Shared Function ComputerName() As String
        Return Environment.MachineName
    End Function

    Public Shared Function FrameworkVersion() As String
        Return Environment.Version.ToString
    End Function

    Public Shared Function OSUser() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' In WebServer mode this returns the requested page's physical file path, or the literal "Web"
    ''' when no page has been set. Otherwise it returns the assembly name.
    ''' </summary>
    Public Shared Function APPName() As String
        If eSystemID = enum_SystemID.WebServer Then
            If Not IsNothing(oPage) Then
                Return oPage.Request.PhysicalPath
            End If
            Return "Web"
        End If
        Return My.Application.Info.AssemblyName
    End Function

    ''' <summary>
    ''' In web mode it gives the same results as ExeFullName. On the desktop it cuts the entry
    ''' assembly path down to the file name before its first dot.
    ''' </summary>
    Public Shared Function ExeName() As String
        If eSystemID = enum_SystemID.WebServer Then
            If Not IsNothing(oPage) Then
                Return oPage.Request.PhysicalPath
            End If
            Return "Web"
        End If
        Dim sName As Str
        Dim sFullName As String = ExeFullName()
        ' InStrRev gives the 1-based position of the last directory separator, or 0 when there is
        ' none, so iPos + 1 is the first character of the file name. For C:\app\Tool.exe on
        ' Windows, iPos is 7 and the name starts at character 8.
        Dim iPos As Integer = InStrRev(sFullName, IO.Path.DirectorySeparatorChar)
        sName = New Str(sFullName)
        sName = sName.Mid(iPos + 1, -1)
        ' InStr counts from 1, so InStr minus 1 is the number of characters before the first dot.
        ' For "Tool.exe" that is 4, which leaves "Tool".
        sName = sName.Left(InStr(sName.Val, ".") - 1)
        Return sName.Val
    End Function

    ''' <summary>
    ''' Outside web mode this is the full path of the process's entry assembly. ExeName and
    ''' GetProductVersion are both derived from it.
    ''' </summary>
    Public Shared Function ExeFullName() As String
        If eSystemID = enum_SystemID.WebServer Then
            If Not IsNothing(oPage) Then
                Return oPage.Request.PhysicalPath
            End If
            Return "Web"
        End If
        Return System.Reflection.Assembly.GetEntryAssembly().Location
    End Function

    ''' <summary>
    ''' Web mode reads the "version" key of appSettings. Desktop mode reports the assembly version
    ''' instead.
    ''' </summary>
    Public Shared Function ExeVerion() As String
        If eSystemID = enum_SystemID.WebServer Then
            Return System.Configuration.ConfigurationManager.AppSettings("version")
        End If
        Return My.Application.Info.Version.ToString
    End Function

    ''' <summary>
    ''' Shell joins relative command names onto this path. In web mode the value is the page's file
    ''' path, not a directory.
    ''' </summary>
    Public Shared Function ExePath() As String
        If eSystemID = enum_SystemID.WebServer Then
            If Not IsNothing(oPage) Then
                Return oPage.Request.PhysicalPath
            End If
            Return "Web"
        End If
        Return My.Application.Info.DirectoryPath
    End Function

#Region "デリート メニュー用"

#Region "API"
    ''' <summary>
    ''' Win32 ShowWindow, called by Shell to show a newly started window and by ActivateWindow to
    ''' restore an existing one.
    ''' </summary>
    Private Declare Auto Function ShowWindow Lib "USER32.DLL" Alias _
    "ShowWindow" (ByVal hWnd As System.IntPtr, ByVal nCmdShow As Integer) As Integer

    Private Const SW_SHOWNORMAL As Integer = 1
    Private Const SW_RESTORE As Integer = 9

    ''' <summary>
    ''' With bRevert False, this returns the handle of the window menu so that DeleteFrmSysMenu can
    ''' modify it.
    ''' </summary>
    Public Declare Function GetSystemMenu Lib "user32.dll" (ByVal hWnd As IntPtr, _
   ByVal bRevert As Boolean) As IntPtr

    Private Declare Auto Function DeleteMenu Lib "USER32.DLL" Alias _
    "DeleteMenu" (ByVal hMenu As System.IntPtr, ByVal uPosition As Integer, ByVal uFlags As Integer) As Boolean

    Private Const SC_CLOSE As Integer = &HF060
    Private Const SC_SIZE As Integer = &HF000
    Private Const SC_MAXIMIZE As Integer = &HF030
    Private Const SC_RESTORE As Integer = &HF120
    Private Const SC_MINIMIZE As Integer = &HF020
    Private Const SC_MOVE As Integer = &HF010
    Private Const WM_SYSCOMMAND As Integer = &H112
#End Region
#Region "Form/ファイル"
    ''' <summary>
    ''' フォームのシステムメニューから移動・サイズ変更・最大化・元に戻すを削除
    ''' </summary>
    ''' <param name="oFrm">Form ｸﾗｽのｲﾝｽﾀﾝｽを渡す</param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub DeleteFrmSysMenu(ByRef oFrm As Form)
        'システムメニューのハンドルを取得'
        Dim hMenu As IntPtr = GetSystemMenu(oFrm.Handle, False)

        ' Each call removes one system command entry identified by its command ID. SC_CLOSE and
        ' SC_MINIMIZE are declared but never passed here.
        DeleteMenu(hMenu, SC_MOVE, WM_SYSCOMMAND)
        DeleteMenu(hMenu, SC_SIZE, WM_SYSCOMMAND)
        DeleteMenu(hMenu, SC_MAXIMIZE, WM_SYSCOMMAND)
        DeleteMenu(hMenu, SC_RESTORE, WM_SYSCOMMAND)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Reports the full bounds of the primary screen only, in pixels, taskbar area included.
    ''' </summary>
    Public Shared Function GetDeviceCaps() As CApp_ScnDeviceInfo
        Dim rt As New CApp_ScnDeviceInfo

        rt.DX = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        rt.DY = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Return rt
    End Function
    ''' <summary>
    ''' The whole stCmdLine string is used as the file to start and no separate arguments are set.
    ''' With eWaitProcess set to Wait, the call blocks with no time limit until the child exits.
    ''' Once the process has started, the result is True whatever its exit code.
    ''' </summary>
    Public Shared Function Shell(ByRef stCmdLine As String, Optional ByRef eWaitProcess As Enum_WaitProcess = Enum_WaitProcess.No) As Boolean

        Dim rt As Boolean
        Dim oProcess As System.Diagnostics.Process
        Dim sFile As Str

        ' A drive letter in the second position (such as "D:tool.exe") or any rooted path is used
        ' as given. Anything else is resolved against ExePath, so "tool.exe" becomes
        ' ExePath\tool.exe.
        If Mid(stCmdLine, 2, 1) = ":" OrElse IO.Path.IsPathRooted(stCmdLine) Then
            sFile = New Str(stCmdLine)
        Else
            sFile = New Str(IO.Path.Combine(CApp.ExePath, stCmdLine))
        End If

        oProcess = New System.Diagnostics.Process
        oProcess.StartInfo.FileName = sFile.Val
        oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

        ' Process.Start returns False when no new process resource was started. That case shows a
        ' message and returns False.
        rt = oProcess.Start

        If rt = False Then
            '失敗時の処理
            Dim ws As String = "アプリケーション起動に失敗しました。[" & stCmdLine & "]"
            CMsg.Info(ws)
            Return False
        Else
            '成功時の処理
            Dim StartHandle As IntPtr
            'ウィンドウ表示 
            StartHandle = oProcess.MainWindowHandle
            ' Shows the new process's main window at its normal size and position.
            ShowWindow(StartHandle, SW_SHOWNORMAL)
        End If

        If eWaitProcess = Enum_WaitProcess.No Then
            Return True
        Else
            ' Blocks until the started process ends, with no timeout, unlike Exec.
            oProcess.WaitForExit()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Scans every running process that has a main window and restores the first one whose title
    ''' contains wi_sWName. Processes without a window are skipped.
    ''' </summary>
    Public Shared Sub ActivateWindow(ByRef wi_sWName As String)
        Dim vProcess As System.Diagnostics.Process

        Dim vProcessArray() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
        For Each vProcess In vProcessArray
            If vProcess.MainWindowHandle <> System.IntPtr.Zero Then
                'メインウィンドウのタイトル取得
                If InStr(vProcess.MainWindowTitle, wi_sWName) > 0 Then
                    ShowWindow(vProcess.MainWindowHandle, SW_RESTORE)
                    Exit For
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' StackFrame(1) is the method that called getClassName, so the result is the full name of the
    ''' caller's type.
    ''' </summary>
    Public Shared Function getClassName() As String
        Return New System.Diagnostics.StackFrame(1).GetMethod().DeclaringType.FullName
    End Function
    ''' <summary>
    ''' Sets the wait cursor and pumps messages with DoEvents so that it appears at once. Any
    ''' exception is swallowed, so this call never throws. NoWait undoes it.
    ''' </summary>
    Public Shared Sub Wait()
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If Not IsNothing(Form.ActiveForm) Then
                Form.ActiveForm.UseWaitCursor = True
            End If
            Application.DoEvents()
        Catch EX As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Counterpart of Wait: restores the default cursor on the active form and pumps messages, also
    ''' swallowing any exception.
    ''' </summary>
    Public Shared Sub NoWait()
        Try
            System.Windows.Forms.Cursor.Current = Cursors.Default
            If Not IsNothing(Form.ActiveForm) Then
                Form.ActiveForm.UseWaitCursor = False
            End If
            Application.DoEvents()
        Catch EX As Exception
        End Try
    End Sub

    ''' <summary>
    ''' プロパティ
    ''' </summary>
    Private Shared p_oProperty As CProperty

    ''' <summary>
    ''' Init assigns a freshly loaded CProperty here and Term clears it to Nothing.
    ''' </summary>
    Public Shared Property oProperty As CProperty
        Get
            Return p_oProperty
        End Get
        Set(value As CProperty)
            p_oProperty = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Server until Init or the setter changes it. The path helpers branch on this value.
    ''' </summary>
    Private Shared p_eSystemID As enum_SystemID = enum_SystemID.Server
    Public Shared Property eSystemID As enum_SystemID
        Get

            Return p_eSystemID
        End Get
        Set(value As enum_SystemID)
            p_eSystemID = value
        End Set
    End Property
    ''' <summary>
    ''' Filled by Init from the sequence "セッション番号" in the database modes only. In Client mode it
    ''' stays Nothing. sSessionID wraps it in a new Str on each read.
    ''' </summary>
    Private Shared p_sSessionID As String
    ''' <summary>
    ''' セッション番号
    ''' </summary>
    Public Shared ReadOnly Property sSessionID As Str
        Get
            Return New Str(p_sSessionID)
        End Get
    End Property
    ''' <summary>
    ''' 初期化処理
    ''' </summary>
    ''' <param name="weSystemID"></param>
    ''' <param name="weDBType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Init(ByVal weSystemID As enum_SystemID, Optional ByVal weDBType As enum_DBType = enum_DBType.Oracle) As Boolean
        'システム区分を設定
        eSystemID = weSystemID

        ' This local oProperty hides the shared property of the same name inside Init. It is
        ' stored in p_oProperty before load runs.
        Dim oProperty As New CProperty
        p_oProperty = oProperty
        oProperty.load("")
        ' Client is the only enum_SystemID member not listed here. Client mode therefore opens no
        ' connection and gets no session number, yet still returns True.
        If eSystemID = enum_SystemID.JobServer Or eSystemID = enum_SystemID.LogServer Or eSystemID = enum_SystemID.Server Or eSystemID = enum_SystemID.WebServer _
            Or eSystemID = enum_SystemID.DirectClient Then
            Dim oDB As IDB
            ' Any value other than Oracle selects PostgreSQL. Both branches read the same four
            ' property keys, DBHOST, DBSERVICE, DBUSER and DBPWD.
            If weDBType = enum_DBType.Oracle Then
                Dim oCDB As New CDBOracle
                If oCDB.Open(oProperty("DBHOST"), oProperty("DBSERVICE"), oProperty("DBUSER"), oProperty("DBPWD")) = False Then
                    CMsg.Errors("ＤＢ接続に失敗しました。")
                    Return False
                End If
                oDB = oCDB
            Else
                Dim oCDB As New CDBPostgreSQL
                If oCDB.Open(oProperty("DBHOST"), oProperty("DBSERVICE"), oProperty("DBUSER"), oProperty("DBPWD")) = False Then
                    CMsg.Errors("ＤＢ接続に失敗しました。")
                    Return False
                End If
                oDB = oCDB
            End If

            ' DB is set before the log connection is opened. If that second open fails, Init
            ' returns False with DB already set and open.
            DB = oDB
            ''ログサーバの場合
            If eSystemID = enum_SystemID.LogServer Then
                ' LogServer mode shares one connection for data and logging.
                oLogDB = oDB
            Else
                ' This local also hides the shared property, which is why the assignment below
                ' names CApp.oLogDB explicitly.
                Dim oLogDB As IDB
                If weDBType = enum_DBType.Oracle Then
                    Dim oCDB As New CDBOracle
                    If oCDB.Open(oProperty("DBHOST"), oProperty("DBSERVICE"), oProperty("DBUSER"), oProperty("DBPWD")) = False Then
                        CMsg.Errors("ＤＢ接続(LOG用)に失敗しました。")
                        Return False
                    End If
                    oLogDB = oCDB
                Else
                    Dim oCDB As New CDBPostgreSQL
                    If oCDB.Open(oProperty("DBHOST"), oProperty("DBSERVICE"), oProperty("DBUSER"), oProperty("DBPWD")) = False Then
                        CMsg.Errors("ＤＢ接続(LOG用)に失敗しました。")
                        Return False
                    End If
                    oLogDB = oCDB
                End If
                CApp.oLogDB = oLogDB
            End If

            ' Client mode opens no database: it runs on the settings of sys.config alone.
            oProperty.LoadDB()
            ' The session number is drawn after the connections are open and LoadDB has run.
            p_sSessionID = CSeq.GetSeq("セッション番号", "", Nothing)
        End If
        ' Reached both by the database modes after a successful connection and by Client mode.
        Return True
    End Function
    ''' <summary>
    ''' 後処理
    ''' </summary>
    ''' <param name="wiExitCode"></param>
    ''' <remarks></remarks>
    Public Shared Sub Term(Optional ByVal wiExitCode As Integer = 0)
        ' Holds the lock on the current CThread object and calls its Wait before DB is closed.
        ' Only DB and oProperty are cleared here; oLogDB is not touched.
        SyncLock p_oThreadRes
            p_oThreadRes.Wait()
            '終了処理
            If IsNothing(DB) = False Then
                DB.Close()
                DB = Nothing
            End If

            '終了処理

            oProperty = Nothing
        End SyncLock
        ' Ends the whole process with wiExitCode, after the lock is released. This call does not
        ' return.
        Environment.Exit(wiExitCode)
    End Sub
    ''' <summary>
    ''' Created once when the type initializes and replaceable through oThreadRes. Term locks
    ''' whichever object is current when it runs.
    ''' </summary>
    Protected Shared p_oThreadRes As New CThread
    Public Shared Property oThreadRes As CThread
        Get
            Return p_oThreadRes
        End Get
        Set(ByVal value As CThread)
            p_oThreadRes = value
        End Set
    End Property

    Private Shared p_oPage As System.Web.UI.Page
    ''' <summary>
    ''' The path and name helpers read this only when eSystemID is WebServer. While it is Nothing
    ''' they return "Web".
    ''' </summary>
    Public Shared Property oPage As System.Web.UI.Page
        Get
            Return p_oPage
        End Get
        Set(ByVal value As System.Web.UI.Page)
            p_oPage = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False instead of throwing on any copy failure, after showing an error listing both
    ''' paths.
    ''' </summary>
    Public Shared Function FileCopy(ByVal InFileName As String, ByVal OutFileName As String) As Boolean
        Try
            FileSystem.FileCopy(InFileName, OutFileName)
        Catch ex As Exception
            Dim sMsg As New Str
            sMsg.AddwithCr("ファイルのコピーに失敗しました")
            sMsg.AddwithCr("元ファイル(" & InFileName & ")")
            sMsg.AddwithCr("先ファイル(" & OutFileName & ")")
            CMsg.Errors(sMsg)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' The Windows directory is taken as the parent of the system directory, so C:\Windows\System32
    ''' gives C:\Windows.
    ''' </summary>
    Public Shared Function GetWindowsDir() As String
        Dim WinFullPath As String
        WinFullPath = GetSystemDir()
        Return IO.Path.GetDirectoryName(WinFullPath)

    End Function
    Public Shared Function GetSystemDir() As String
        Return Environment.SystemDirectory
    End Function

#Region "ファイル"
    ''' <summary>
    ''' 一時ディレクトリを戻す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTmpDir() As String
        Return IO.Path.GetTempPath
    End Function
    ''' <summary>
    ''' 一時ファイル名を戻す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getTmpFile() As String
        ' Path.GetTempFileName creates an empty file on disk and returns its path.
        Return IO.Path.GetTempFileName
    End Function
#End Region


    ''' <summary>
    ''' Time limit for Exec in milliseconds: 60000 is 60 seconds.
    ''' </summary>
    Private Const pC_iExecWaitTime As Integer = 60000
    ''' <summary>
    ''' Returns True when called with No right after the start, or when the process exits within 60
    ''' seconds with exit code 0. It returns False on timeout, on a nonzero exit code or on any
    ''' exception, which is shown through CMsg.Errors.
    ''' </summary>
    Public Overloads Shared Function Exec(ByVal wsExecName As String, Optional ByVal wsArg As String = "", Optional ByVal weWaitForExit As enum_WaitForExit = enum_WaitForExit.Yes) As Boolean

        Try
            Dim oProcess As System.Diagnostics.Process
            ' Str.IsSP decides between starting without arguments and passing wsArg.
            If Str.IsSP(wsArg) Then
                oProcess = System.Diagnostics.Process.Start(wsExecName)
            Else
                oProcess = System.Diagnostics.Process.Start(wsExecName, wsArg)
            End If

            If weWaitForExit = enum_WaitForExit.No Then
                Return True
            End If

            ' On timeout the child keeps running; only the result becomes False.
            If oProcess.WaitForExit(pC_iExecWaitTime) = False Then
                Return False
            End If

            If oProcess.ExitCode <> 0 Then
                Return False
            End If
        Catch ex As Exception
            CMsg.Errors(ex)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Splits the SQL into clauses, shows them in a CLstwin list window, and returns the chosen
    ''' row. It returns Nothing when the SQL is empty, parsing fails or nothing is chosen.
    ''' </summary>
    Public Shared Function SelectCD(ByVal wsSQL As String, Optional ByVal wsSelectTitle As String = "") As CDic(Of String, String)
        Dim oSql As New CSql(wsSQL)
        If oSql.IsSP Then
            Return Nothing
        End If

        'リストウィン検索
        Dim oP As CSqlParser
        oP = New CSqlParser(oSql, CSqlParser.enum_WithSchema.Yes)

        If oP.bSuccess = False Then
            Return Nothing
        End If

        Dim oPara As New CLstwin.CLstWin_Parameter
        If Str.IsSP(wsSelectTitle) = False Then
            oPara.sTitle = wsSelectTitle
        Else
            ' Without a title, the first parsed column name plus "検索" is used. A first column CODE
            ' gives "CODE検索".
            oPara.sTitle = oP(0).ColumnName & "検索"
        End If
        oPara.bAutoSearch = False
        oPara.bNecessarySearch = False
        oPara.sSelectFrom = oP.sSelect & vbCrLf & oP.sFrom & vbCrLf
        oPara.sWhere = oP.sWhere
        ' The GROUP BY, HAVING and ORDER BY parts are packed together into sOrder in that order,
        ' separated by line breaks.
        oPara.sOrder = oP.sGroupby & vbCrLf & oP.sHaving & vbCrLf & oP.sOrderby
        ' Each parsed column becomes a column of the list window.
        For ii As Integer = 0 To oP.Count - 1
            oPara.oLstWinCol.Add(oP(ii))
        Next
        Dim oForm As New CLstwin
        oForm.Init(oPara)
        ' bSelect and oSelectedItem are read right after Init returns.
        If oForm.bSelect = False Then Return Nothing
        Return oForm.oSelectedItem

    End Function

    Shared Function GetProductVersion(Optional ByVal wsExeName As String = "") As String
        Dim rt As String
        Dim fvi As System.Diagnostics.FileVersionInfo
        ' Reads the ProductVersion from the version resource of the file at ExeFullName.
        fvi = System.Diagnostics.FileVersionInfo.GetVersionInfo(CApp.ExeFullName)
        rt = fvi.ProductVersion

        Return rt
    End Function

    ''' <summary>
    ''' Primary screen width and height in pixels, as filled by GetDeviceCaps.
    ''' </summary>
    Public Class CApp_ScnDeviceInfo
        Public DX As Integer
        Public DY As Integer
    End Class

    ''' <summary>
    ''' Simple timer around one Stopwatch. Stopwatch.Start resumes rather than resets, so repeated
    ''' TimeStart and Dbg_TimeEnd pairs add to the same elapsed total.
    ''' </summary>
    Public Class CDbg
        Public Sub TimeStart()
            p_oSW.Start()
            p_sStTime = Format(Now, "yyyy/MM/dd HH:mm:ss")
        End Sub
        Public Sub Dbg_TimeEnd()
            p_oSW.Stop()
            Dim ts As System.TimeSpan = p_oSW.Elapsed
            p_sEdTime = Format(Now, "yyyy/MM/dd HH:mm:ss")
            ' Debug.Print writes only in builds with DEBUG defined.
            Debug.Print("CmnDbg_Timer start:" & p_sStTime & "             end  :" & p_sEdTime & "             time :" & ts.ToString)
        End Sub
        ''' <summary>
        ''' Called while running, this gives the live elapsed time; after Dbg_TimeEnd it gives the
        ''' stopped total.
        ''' </summary>
        Public Function GetTime() As String
            Return p_oSW.Elapsed.ToString
        End Function

        Private p_oSW As New Stopwatch
        Private p_sStTime As String
        Private p_sEdTime As String
    End Class

    ''' <summary>
    ''' ログサーバで必要
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Enum_WaitProcess
        ''' <summary>
        ''' Selects whether Shell waits for the started process to exit.
        ''' </summary>
        Wait
        No
    End Enum
    ''' <summary>
    ''' アクティブDBの種類
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enum_DBType
        ''' <summary>
        ''' Init treats every value other than Oracle as PostgreSQL.
        ''' </summary>
        Oracle
        PostgreSQL
    End Enum

    ''' <summary>
    ''' システム区分
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enum_SystemID
        ''' <summary>
        ''' フル機能のAPサーバ
        ''' </summary>
        ''' <remarks></remarks>
        Server

        ''' <summary>
        ''' ログサーバ機能がない、クライアント用
        ''' </summary>
        ''' <remarks></remarks>
        Client

        ''' <summary>
        ''' APサーバの機能の内、ログサーバだけを実行
        ''' </summary>
        ''' <remarks></remarks>
        LogServer
        ''' <summary>
        ''' ＪＯＢサーバ用
        ''' </summary>
        ''' <remarks></remarks>
        JobServer
        ''' <summary>
        ''' Webサーバ用
        ''' </summary>
        ''' <remarks></remarks>
        WebServer

        ''' <summary>
        ''' サーバーにシム起動
        ''' </summary>
        ''' <remarks></remarks>
        DirectClient
    End Enum

    ''' <summary>
    ''' Selects whether Exec waits, for at most 60 seconds, and checks the exit code.
    ''' </summary>
    Public Enum enum_WaitForExit
        Yes
        No
    End Enum

End Class
