Imports Npgsql
Imports System.Data.Common
''' <summary>
''' PostgreSQL implementation of IDB over Npgsql: one connection, named cursors kept open between
''' Fetch calls, at most one transaction, and the current row exposed through Cols.
''' </summary>
Public Class CDBPostgreSQL
    Inherits IDB
    Dim p_oCn As NpgsqlConnection
    ''' <summary>
    ''' Open readers keyed by cursor name. The default name is replaced by CApp.ExeName(), so
    ''' callers that omit the name share one cursor.
    ''' </summary>
    Private p_oReaders As Dictionary(Of String, NpgsqlDataReader)
    ''' <summary>
    ''' Last SQL text passed to OpenCur, GetRecord or Execute, which GetPrevSql returns.
    ''' </summary>
    Private p_sPrevSql As String
    ''' <summary>
    ''' Current transaction, or Nothing when none is open. Execute and getSqlCommand attach it to
    ''' their commands, while GetRecord and OpenCur build commands without it.
    ''' </summary>
    Private p_oTS As NpgsqlTransaction

    ''' <summary>
    ''' Columns of the last row read by GetRecord or Fetch. SetCols rebuilds them on each read and
    ''' keys them by upper-cased column name.
    ''' </summary>
    Private p_oCols As New CDic(Of String, CDBPostgreSQLCol)
    ''' <summary>
    ''' Set to True just before an error message is shown and back to False after it. While it is
    ''' True, each method that tests it exits at once with its default result (False, or Nothing for
    ''' getSysDate), so calls made during the message do not reach the database.
    ''' </summary>
    Private p_bHasErrors As Boolean = False

    ''' <summary>
    ''' Keys must be upper case because SetCols stores names through UCase; for example, a column
    ''' selected as sysd is found only as "SYSD".
    ''' </summary>
    Default Public Overrides ReadOnly Property Cols(ByVal sKey As String) As IDBCol
        Get
            Return p_oCols(sKey)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Cols(ByVal wiIndex As Integer) As IDBCol
        Get
            Return p_oCols.ItembyIndex(wiIndex)
        End Get
    End Property

    Public Overrides Function ColsCount() As Integer
        Return p_oCols.Count
    End Function

    ''' <summary>
    ''' The same upper-case rule applies here. A name with no Latin letters, such as 名称, is
    ''' unchanged by UCase.
    ''' </summary>
    Public Overrides Function ColsContainsColumn(ByVal wsColumnName As String) As Boolean
        Return p_oCols.ContainsKey(wsColumnName)
    End Function

    Public Overrides Property bHasErrors() As Boolean
        Get
            Return p_bHasErrors
        End Get
        Set(ByVal Value As Boolean)
            p_bHasErrors = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the connection string with the port fixed at 5432 and pooling on, then opens the
    ''' connection. Any failure shows a message naming the host and user (not the password) and
    ''' returns False.
    ''' </summary>
    Public Function Open(ByVal Host As String, ByVal wsDBName As String, ByVal Uid As String, ByVal Pwd As String) As Boolean
        If bHasErrors Then Exit Function

        p_oCn = New NpgsqlConnection()
        ' Close drops the cursor list, so each Open starts a new one.
        p_oReaders = New Dictionary(Of String, NpgsqlDataReader)

        Try
            Dim StrCnct = New Str()
            StrCnct.Add("Server=" & Host)
            StrCnct.Add(";Port=5432")
            StrCnct.Add(";Database=" & wsDBName)
            StrCnct.Add(";User Id=" & Uid)
            StrCnct.Add(";Password=" & Pwd)
            StrCnct.Add(";Pooling=True;MinPoolSize=2; Encoding=UTF8;Timeout=60")
            p_oCn.ConnectionString = StrCnct.Val

            ' Wait is paired with NoWait on the success path and on each catch path, so a failed
            ' open still ends the wait state.
            CApp.Wait()
            p_oCn.Open()
            CApp.NoWait()
        Catch ex As NpgsqlException
            bHasErrors = True
            CApp.NoWait()
            Dim StrMsg = New Str()
            StrMsg.Add("DBオープンエラー" & Chr(13))
            StrMsg.Add("接続文字列=[" & Host & "]" & Chr(13))
            StrMsg.Add("ユーザID=[" & Uid & "]" & Chr(13))
            StrMsg.Add(GetDBErrMsg(ex))
            CMsg.Errors(StrMsg.Val)
            bHasErrors = False
            Return (False)
        Catch ex As System.Exception
            bHasErrors = True
            CApp.NoWait()
            Dim StrMsg = New Str()
            StrMsg.Add("DBオープンエラー" & Chr(13))
            StrMsg.Add("接続文字列=[" & Host & "]" & Chr(13))
            StrMsg.Add("ユーザID=[" & Uid & "]" & Chr(13))
            StrMsg.Add(ex.Message)
            CMsg.Errors(StrMsg.Val)
            bHasErrors = False
            Return (False)
        End Try

        Return (True)
    End Function

    Private Function GetDBErrMsg(ByVal ex As NpgsqlException) As String
        Dim oStr = New Str()
        ' Only a PostgresException carries server details; any other Npgsql error reports just its
        ' message.
        Dim oPgEx As PostgresException = TryCast(ex, PostgresException)
        If oPgEx Is Nothing Then Return "DBエラー=[" & ex.Message & "]"
        ' Joins the SQL state, server message, detail and the failing statement's SQL with commas;
        ' the statement part is empty when no statement is attached.
        oStr.Add("DBエラー=[" &
              oPgEx.SqlState & "," &
              oPgEx.MessageText & "," &
              oPgEx.Detail & "," &
              oPgEx.Statement?.SQL)
        Return oStr.Val
    End Function

    ''' <summary>
    ''' Rolls back any open transaction, closes the connection, then closes every open cursor and
    ''' forgets the last SQL. The cursor list is set to Nothing, so Open must run before cursors are
    ''' used again.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If bHasErrors Then Exit Function
        Try
            ' An open transaction is rolled back while its connection is still open.
            If Not IsNothing(p_oTS) Then   '前回TS中だった場合の対応
                p_oTS.Rollback()
            End If
            p_oCn.Close()
            p_oCn.Dispose()

            p_oCn = Nothing
        Catch ex As NpgsqlException
            bHasErrors = True
            Dim StrMsg = New Str()
            StrMsg.Add("DBクローズエラー")
            StrMsg.Add(GetDBErrMsg(ex))

            CMsg.Errors(StrMsg.Val)
            bHasErrors = False
            Return (False)
        End Try

        ' The transaction is cleared only after the connection has closed without an error.
        p_oTS = Nothing
        For Each oRdr As NpgsqlDataReader In p_oReaders.Values
            oRdr.Close()
            oRdr.Dispose()
        Next

        p_oReaders.Clear()
        p_oReaders = Nothing
        p_sPrevSql = Nothing
        Return (True)
    End Function

    ''' <summary>
    ''' Opening a name already in use first closes that cursor, so each name refers to at most one
    ''' reader. CurIndex is ByRef, so a caller's variable holding the default name is rewritten to
    ''' CApp.ExeName().
    ''' </summary>
    Public Overrides Function OpenCur(ByVal SQL As String, Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
        If bHasErrors Then Exit Function

        If CurIndex = pC_sDefaultCurIndex Then CurIndex = CApp.ExeName()

        If p_oReaders.ContainsKey(CurIndex) Then CloseCur(CurIndex)

        p_sPrevSql = SQL

        Dim cmd As NpgsqlCommand = New NpgsqlCommand(SQL, p_oCn)
        cmd.CommandType = CommandType.Text

        Dim rd As NpgsqlDataReader
        Try
            rd = cmd.ExecuteReader()
        Catch ex As NpgsqlException
            bHasErrors = True
            Dim StrMsg = New Str()
            StrMsg.Add("DBカーソルオープンエラー")
            StrMsg.Add(GetDBErrMsg(ex))

            CMsg.Errors(StrMsg)
            bHasErrors = False
            Return (False)
        End Try

        ' The reader stays open, and Fetch reads it one row at a time until CloseCur or another
        ' OpenCur with this name.
        p_oReaders.Add(CurIndex, rd)

        Return (True)
    End Function

    ''' <summary>
    ''' Closes and removes the named reader. The name must be in the list, because the dictionary
    ''' indexer throws for a missing key.
    ''' </summary>
    Public Overrides Function CloseCur(Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
        If bHasErrors Then Exit Function
        If CurIndex = pC_sDefaultCurIndex Then CurIndex = CApp.ExeName()
        p_oReaders(CurIndex).Close()
        p_oReaders(CurIndex).Dispose()
        p_oReaders(CurIndex) = Nothing
        p_oReaders.Remove(CurIndex)
        Return (True)
    End Function

    ''' <summary>
    ''' Reads only the first row and closes the reader before returning. When a row exists, it
    ''' returns True and fills Cols; with no rows, it returns False and Cols ends up empty, because
    ''' SetCols adds columns only when the reader has rows.
    ''' </summary>
    Public Overrides Function GetRecord(ByVal SQL As String, Optional ByVal weWithSchema As IDB.enum_WithSchema = IDB.enum_WithSchema.No) As Boolean
        If bHasErrors Then Exit Function
        p_sPrevSql = SQL
        Dim bRet As Boolean
        Dim cmd As NpgsqlCommand = New NpgsqlCommand(SQL, p_oCn)
        cmd.CommandType = CommandType.Text
        Dim rd As NpgsqlDataReader
        Try
            rd = cmd.ExecuteReader()
        Catch ex As NpgsqlException
            bHasErrors = True
            Dim StrMsg = New Str()
            StrMsg.Add("DB GetRecord エラー")
            StrMsg.Add(GetDBErrMsg(ex))
            CMsg.Errors(StrMsg)
            bHasErrors = False
            Return (False)
        End Try
        bRet = True
        If rd.Read() = False Then bRet = False
        SetCols(rd, weWithSchema)
        rd.Close()
        Return bRet
    End Function

    ''' <summary>
    ''' Advances the named cursor and refreshes Cols with the new row. At the end it closes the
    ''' reader and returns False; Cols keeps the last row read, and the closed reader stays listed
    ''' under its name.
    ''' </summary>
    Public Overrides Function Fetch(Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
        If bHasErrors Then Exit Function
        If CurIndex = pC_sDefaultCurIndex Then CurIndex = CApp.ExeName()
        Dim rd As NpgsqlDataReader
        rd = p_oReaders(CurIndex)
        If rd.Read() = False Then rd.Close() : Return False
        SetCols(rd)
        Return (True)
    End Function

    ''' <summary>
    ''' Each field becomes a CDBPostgreSQLCol keyed by its upper-cased name and typed from the
    ''' PostgreSQL internal type name. varchar and text become Str; numeric, int4 and int8 become
    ''' Num; date and timestamp types become a yyyy/MM/dd HH:mm:ss string in invariant culture. A
    ''' NULL field is marked null, and a field of any other type is added with no value set.
    ''' </summary>
    Protected Sub SetCols(ByVal reader As NpgsqlDataReader, Optional ByVal weWithSchema As IDB.enum_WithSchema = IDB.enum_WithSchema.No)
        If IsNothing(p_oCols) Then p_oCols = New CDic(Of String, CDBPostgreSQLCol)
        p_oCols.Clear()
        Dim sTypeName As String
        Dim iPtr As Integer = 0
        For iPtr = 0 To reader.FieldCount - 1
            Dim oCol As New CDBPostgreSQLCol
            oCol.ColumnName = UCase(reader.GetName(iPtr))
            ''空でなければセット
            If reader.HasRows Then
                sTypeName = reader.GetPostgresType(iPtr).InternalName
                oCol.sDbColTypeName = sTypeName
                If reader.IsDBNull(iPtr) Then
                    oCol.SetNull()  'ここでは文字ではなくnullとする。必要な時にnullのはず
                Else
                    Select Case sTypeName
                        Case "varchar", "text" : oCol.Str = reader.GetString(iPtr)
                        Case "numeric" : oCol.Num = reader.GetDecimal(iPtr)
                        Case "int4" : oCol.Num = reader.GetInt32(iPtr) '数量変換エラー回避
                        Case "int8" : oCol.Num = reader.GetInt64(iPtr)
                        Case "date", "timestamp", "timestamptz"
                            oCol.DateYMDHMS = reader.GetDateTime(iPtr).ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    End Select

                End If
                p_oCols.Add(oCol.ColumnName, oCol)
            End If
        Next
    End Sub

    Public Overrides Function GetPrevSql() As String
        GetPrevSql = p_sPrevSql
    End Function

    ''' <summary>
    ''' A second BeginTS while a transaction is open does nothing, so transactions do not nest, and
    ''' a single CommitTS or RollBackTS ends the transaction.
    ''' </summary>
    Public Overrides Sub BeginTS()
        If Not IsNothing(p_oTS) Then Exit Sub

        p_oTS = p_oCn.BeginTransaction
    End Sub

    ''' <summary>
    ''' Needs an open transaction, and clears it afterwards so BeginTS can start a new one.
    ''' </summary>
    Public Overrides Sub CommitTS()
        p_oTS.Commit()

        p_oTS = Nothing
    End Sub

    Public Overrides Sub RollBackTS()
        p_oTS.Rollback()

        p_oTS = Nothing
    End Sub


    ''' <summary>
    ''' Runs a non-query inside the current transaction, if there is one. It returns True whatever
    ''' the number of affected rows, including 0, and returns False only for an NpgsqlException,
    ''' which is shown as a message.
    ''' </summary>
    Public Overrides Function Execute(ByVal SQL As String) As Boolean
        'Npgsql用
        If bHasErrors Then Exit Function
        p_sPrevSql = SQL
        Dim iRecords As Integer
        Try
            Dim cmd As NpgsqlCommand = New NpgsqlCommand(SQL, p_oCn, p_oTS)
            iRecords = cmd.ExecuteNonQuery()
            If iRecords = 0 Then
                Return True
            End If
        Catch ex As NpgsqlException
            bHasErrors = True
            Dim StrMsg = New Str()
            StrMsg.Add("DB Execute エラー")
            StrMsg.Add(GetDBErrMsg(ex))
            CMsg.Errors(StrMsg)
            bHasErrors = False
            Return (False)
        End Try
        Return (True)
    End Function

    ''' <summary>
    ''' Asks the server for current_timestamp formatted by TO_CHAR with wi_sFmt, so the format uses
    ''' PostgreSQL patterns such as the default YYYY/MM/DD. The result comes back through the column
    ''' aliased SYSD, and an empty string is returned when no row is read.
    ''' </summary>
    Public Overrides Function getSysDate(Optional ByRef wi_sFmt As String = "YYYY/MM/DD") As String
        If bHasErrors Then Exit Function
        Dim ws_DB As New Str(wi_sFmt)
        Dim wsSql As String
        Try
            wsSql = ""
            wsSql &= " SELECT TO_CHAR(current_timestamp," & ws_DB.setDBStr & ") AS SYSD "
            Dim b As Boolean
            b = GetRecord(wsSql)
            If b = False Then
                bHasErrors = True
                CMsg.Errors("DB日付取得エラー")
                bHasErrors = False
                Return ""
            End If
        Catch exp As System.Exception
            bHasErrors = True
            CMsg.Errors(exp)
            bHasErrors = False
        End Try
        Return p_oCols("SYSD")
    End Function

    ''' <summary>
    ''' The cursor list exists from construction, and each Open replaces it with a new one.
    ''' </summary>
    Public Sub New()
        p_oReaders = New Dictionary(Of String, NpgsqlDataReader)
    End Sub

    Dim p_oExecGrpSql As List(Of String)

    Protected Property oExecGrpSql() As List(Of String)
        Get
            Return p_oExecGrpSql
        End Get
        Set(ByVal Value As List(Of String))
            p_oExecGrpSql = Value
        End Set
    End Property

    ''' <summary>
    ''' Must run before ExecGrpAdd, which adds to the list created here; each call starts a new,
    ''' empty group.
    ''' </summary>
    Public Overrides Sub ExecGrpInit()
        oExecGrpSql = New List(Of String)
    End Sub

    Public Overrides Sub ExecGrpAdd(ByVal wSql As String)
        p_oExecGrpSql.Add(wSql)
    End Sub

    ''' <summary>
    ''' Runs the queued statements in order and stops at the first failure. Statements already run
    ''' are not undone unless the caller wrapped the group in BeginTS and then rolls back.
    ''' </summary>
    Public Overrides Function ExecGrp() As Boolean
        For Each sSql As String In oExecGrpSql
            If Execute(sSql) = False Then Return False
        Next
        Return (True)
    End Function

    ''' <summary>
    ''' The adapter's select command comes from getSqlCommand, so it carries the current transaction
    ''' for ordinary SQL.
    ''' </summary>
    Public Overrides Function getDataAdapter(ByVal wsSql As String) As System.Data.Common.DbDataAdapter
        Dim oDA As NpgsqlDataAdapter = New NpgsqlDataAdapter(getSqlCommand(wsSql))
        Return (oDA)
    End Function
    Public Overrides Function getSqlCommandBuilder(ByVal woDataAdapter As System.Data.Common.DbDataAdapter) As System.Data.Common.DbCommandBuilder
        Dim oCBr As NpgsqlCommandBuilder = New Npgsql.NpgsqlCommandBuilder(woDataAdapter)
        Return (oCBr)
    End Function
    ''' <summary>
    ''' When Str.IsSP is true for wsSql, the command has only the connection, with no text or
    ''' transaction; otherwise it gets the text, the connection and the current transaction.
    ''' </summary>
    Public Overrides Function getSqlCommand(Optional ByVal wsSql As String = "") As System.Data.Common.DbCommand
        If Str.IsSP(wsSql) Then
            Dim oCmd As NpgsqlCommand = New NpgsqlCommand()
            oCmd.Connection = p_oCn
            Return oCmd
        Else
            Dim oCmd As NpgsqlCommand = New NpgsqlCommand(wsSql, p_oCn, p_oTS)
            Return oCmd
        End If
    End Function

    Public Overrides Function getSqlParameter() As System.Data.Common.DbParameter
        Dim oPram As NpgsqlParameter = New NpgsqlParameter()
        Return oPram
    End Function

    Public Overrides Function GetNoNullSP() As Str
        Return New Str("")
    End Function

    Property oTS() As NpgsqlTransaction
        Get
            Return (p_oTS)
        End Get
        Set(ByVal Value As NpgsqlTransaction)
            p_oTS = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports InTransaction exactly while p_oTS is set, which is between BeginTS and CommitTS or
    ''' RollBackTS.
    ''' </summary>
    Public Overrides Function GetTransactionStatus() As IDB.enum_TransactionStatus
        If Not IsNothing(oTS) Then Return IDB.enum_TransactionStatus.InTransaction
        Return IDB.enum_TransactionStatus.No
    End Function

    Public Overrides Function GetDBCol() As IDBCol
        Return New CDBPostgreSQLCol
    End Function

    ''' <summary>
    ''' Kind of value a CDBPostgreSQLCol holds, recorded by whichever of its setters ran last.
    ''' </summary>
    Public Enum enum_DBColType
        Number
        Str
        Date_enum
        Text
    End Enum
End Class
''' <summary>
''' Holds one value in p_oVal, together with a null flag and the kind set by the last setter. The
''' date setters store their values as normalized text.
''' </summary>
Public Class CDBPostgreSQLCol
    Inherits IDBCol
    Private p_eColType As CDBPostgreSQL.enum_DBColType

    ''' <summary>
    ''' Null reads as an empty string. A stored Double is turned into text with ToString, and date
    ''' text is returned as it is.
    ''' </summary>
    Overrides Property [Str]() As Str
        Get
            If p_bNull Then Return ""
            If TypeOf p_oVal Is Str Then
                Return CType(p_oVal, Str)
            End If
            '型を判定して返す
            If TypeOf p_oVal Is Double Then
                Return p_oVal.ToString
            End If
            Return CStr(p_oVal)
        End Get
        Set(ByVal value As Str)
            p_oVal = value
            p_bNull = False
            p_eColType = CDBPostgreSQL.enum_DBColType.Str
        End Set
    End Property
    ''' <summary>
    ''' Null reads as NaN, and setting NaN marks the column null, so NaN and null are handled as the
    ''' same value.
    ''' </summary>
    Overrides Property [Num]() As Double
        Get
            If p_bNull Then Return Double.NaN
            Return (CDbl(p_oVal))
        End Get
        Set(ByVal value As Double)
            If Double.IsNaN(value) Then
                SetNull()
                Return
            End If
            p_oVal = value
            p_bNull = False
            p_eColType = CDBPostgreSQL.enum_DBColType.Number
        End Set
    End Property
    Public Property DateYMD() As Str
        Get
            If p_bNull Then Return ""
            ' Read after DateYMDHMS was set, only the date part is given.
            Return Strings.Left(CType(p_oVal, String), 10)
        End Get
        Set(ByVal value As Str)
            ' ParseExact throws FormatException unless the text matches yyyy/MM/dd exactly; for
            ' example, a value with a time part or with dashes is rejected.
            Dim ldtmWork As Date = System.DateTime.ParseExact(value, "yyyy/MM/dd", System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None)
            p_oVal = ldtmWork.ToString("yyyy/MM/dd")
            p_bNull = False
            p_eColType = CDBPostgreSQL.enum_DBColType.Date_enum
        End Set
    End Property
    Public Property DateHMS() As Str
        Get
            If p_bNull Then Return ""
            ' Read after DateYMDHMS was set, only the time part is given.
            Return Strings.Right(CType(p_oVal, String), 8)
        End Get
        Set(ByVal value As Str)
            Dim ldtmWork As Date = System.DateTime.ParseExact(value, "HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None)

            p_oVal = ldtmWork.ToString("HH:mm:ss")
            p_bNull = False
            p_eColType = CDBPostgreSQL.enum_DBColType.Date_enum
        End Set
    End Property
    Public Property DateYMDHMS() As Str
        Get
            If p_bNull Then Return ""
            Return (CType(p_oVal, String))
        End Get
        Set(ByVal value As Str)
            ' Parsing and reformatting with the same pattern keeps the stored text in one form;
            ' text that does not match yyyy/MM/dd HH:mm:ss throws FormatException.
            Dim ldtmWork As Date = System.DateTime.ParseExact(value, "yyyy/MM/dd HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None)

            p_oVal = ldtmWork.ToString("yyyy/MM/dd HH:mm:ss")
            p_bNull = False
            p_eColType = CDBPostgreSQL.enum_DBColType.Date_enum
        End Set
    End Property

    ''' <summary>
    ''' Before any setter runs, the kind is Number, the enum's first member; SetNull leaves the kind
    ''' unchanged.
    ''' </summary>
    Public Function Type() As CDBPostgreSQL.enum_DBColType
        Return p_eColType
    End Function
    Public Overloads Shared Widening Operator CType(ByVal wi_oStr As CDBPostgreSQLCol) As String
        Return wi_oStr.Str.Val
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal wi_oStr As CDBPostgreSQLCol) As Str
        Return wi_oStr.Str
    End Operator

    ''' <summary>
    ''' Text is chosen by kind. A date gives the whole stored string, so a value set through DateYMD
    ''' yields 10 characters and one set through DateHMS yields 8.
    ''' </summary>
    Public Overrides ReadOnly Property getBufferVal() As String
        Get
            If Me.Type = CDBPostgreSQL.enum_DBColType.Str Then
                Return Me.Str.Val
            ElseIf Me.Type = CDBPostgreSQL.enum_DBColType.Date_enum Then
                Return Me.DateYMDHMS.Val
            ElseIf Me.Type = CDBPostgreSQL.enum_DBColType.Number Then
                Return Me.Num.ToString
            Else
                Return ""
            End If
        End Get
    End Property
End Class
