' Wraps an Oracle Data Provider connection behind the IDB interface, so the rest of the program
' can run queries, statements and transactions without using the provider types directly. Open
' must run first: it builds the connection and the reader dictionary that the other methods use.
' GetRecord reads one row, while OpenCur and Fetch step through named readers. Both paths copy
' each row through SetCols into a keyed set of CDBOraCol values, which the Cols indexers expose
' until the next row replaces them. ExecGrpInit, ExecGrpAdd and ExecGrp queue statements and send
' them as one anonymous block through Execute, and BeginTS, CommitTS, RollBackTS and Close share
' one transaction field.
Imports Oracle.DataAccess.Client

Public Class CDBOracle
    Inherits IDB

    ''' <summary>
    ''' Created by Open and released and set to Nothing by Close. Every command, adapter and
    ''' transaction in this class is built on it.
    ''' </summary>
    Private p_oCn As OracleConnection
    ''' <summary>
    ''' Open readers, keyed by cursor name. Callers that leave the name at its default all share the
    ''' entry named by CApp.ExeName().
    ''' </summary>
    Private p_oReaders As Dictionary(Of String, OracleDataReader)

    ''' <summary>
    ''' Holds the SQL last passed to OpenCur, GetRecord or Execute, for GetPrevSql. Close sets it to
    ''' Nothing.
    ''' </summary>
    Private p_sPrevSql As String
    ''' <summary>
    ''' Is Nothing whenever no transaction is open. GetTransactionStatus reports that state from
    ''' this field alone.
    ''' </summary>
    Private p_oTS As OracleTransaction

    ''' <summary>
    ''' Holds only the last row read. GetRecord and Fetch leave it unchanged when they find no row,
    ''' so a caller must check their result before reading Cols.
    ''' </summary>
    Private p_oCols As CDic(Of String, CDBOraCol) = New CDic(Of String, CDBOraCol)
    Private p_bHasErrors As Boolean = False

    ''' <summary>
    ''' Stays Nothing until ExecGrpInit runs, so ExecGrpAdd needs that call first.
    ''' </summary>
    Private p_oExecGrpSql As List(Of String)

    Public Property oTs() As OracleTransaction
        Get
            oTs = p_oTS
        End Get
        Set(ByVal value As OracleTransaction)
            p_oTS = value
        End Set
    End Property

    ''' <summary>
    ''' Both indexers read the row last copied by SetCols. Name keys are the column names or aliases
    ''' that the reader reported.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property Cols(ByVal sKey As String) As IDBCol
        Get
            Return p_oCols.Item(sKey)
        End Get
    End Property

    Default Public Overloads Overrides ReadOnly Property Cols(ByVal wiIndex As Integer) As IDBCol
        Get
            Return p_oCols.Itembyindex(wiIndex)
        End Get
    End Property

    Public Overrides Property bHasErrors() As Boolean
        Get
            Return p_bHasErrors
        End Get
        Set(ByVal value As Boolean)
            p_bHasErrors = value
        End Set
    End Property

    Public Overrides Function ColsCount() As Integer
        Return p_oCols.Count
    End Function

    Public Overrides Function ColsContainsColumn(ByVal wsColumnName As String) As Boolean
        Return p_oCols.ContainsKey(wsColumnName)
    End Function

    ''' <summary>
    ''' When bHasErrors is already True, the empty branch leaves the function's default result, so
    ''' Open returns False without touching the connection.
    ''' </summary>
    Public Function Open(ByVal Host As String, ByVal sSrvName As String, ByVal Uid As String, ByVal Pwd As String) As Boolean
        If bHasErrors Then
        Else
            p_oCn = New OracleConnection
            p_oReaders = New Dictionary(Of String, OracleDataReader)

            Try
                Dim wConnStr As Str = New Str()
                wConnStr.Add("User Id=" & Uid)
                wConnStr.Add("; Password=" & Pwd)
                ' A full connect descriptor is given, so the service is reached by host, a fixed
                ' TCP port and service name rather than by a configured alias.
                wConnStr.Add("; Data Source=(DESCRIPTION = (ADDRESS_LIST = ")
                wConnStr.Add("(ADDRESS = (PROTOCOL = TCP)(HOST = " & Host & ")")
                wConnStr.Add("(PORT = 1521)))(CONNECT_DATA = (SERVER = DEDICATED)")
                wConnStr.Add("(SERVICE_NAME = " & sSrvName & ")));")

                ' Appends the pooling options to the same string. The semicolon at the start of
                ' each piece separates it from the previous option.
                wConnStr.Add(";Pooling=true; Connection Lifetime=120; Connection Timeout=60")
                wConnStr.Add(";Max Pool Size=25; Min Pool Size=10; Incr Pool Size=5; Decr Pool Size=2")

                p_oCn.ConnectionString = wConnStr

                ' The wait state covers only the blocking Open call. The catch calls NoWait as
                ' well, so the wait state also ends when the open fails.
                CApp.Wait()

                p_oCn.Open()

                CApp.NoWait()

            Catch ex As OracleException
                Dim wsMsg As Str
                ' bHasErrors is True only while the message is shown. Any call into this object
                ' during that time returns False from its empty branch. The message names the host
                ' and user but not the password.
                bHasErrors = True
                CApp.NoWait()
                wsMsg = New Str()
                wsMsg.Add("DBオープンエラー" & vbCr)
                wsMsg.Add("接続文字列=[" & Host & "]" & vbCr)
                wsMsg.Add("ユーザID=[" & Uid & "]" & vbCr)
                wsMsg.Add(GetDBErrMsg(ex))
                CMsg.Errors(wsMsg.Val)
                bHasErrors = False

                Return False
            End Try
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds one bracketed entry per OracleError carried by the exception, each giving its number,
    ''' message and source.
    ''' </summary>
    Private Function GetDBErrMsg(ByVal ex As OracleException) As String
        Dim wMsg As Str = New Str()
        Dim oError As OracleError

        For Each oError In ex.Errors
            wMsg.Add("DBエラー=[" & oError.Number & "," & oError.Message & "," & oError.Source & "]")
        Next
        Return wMsg.Val
    End Function

    ''' <summary>
    ''' Rolls back any open transaction, closes the connection, then closes every reader still open.
    ''' If the provider throws, it returns False before the readers and the transaction field are
    ''' cleared.
    ''' </summary>
    Public Overrides Function Close() As Boolean
        If bHasErrors Then
        Else
            Try
                ' An open transaction is rolled back while its connection is still open.
                If Not IsNothing(p_oTS) Then
                    p_oTS.Rollback()
                End If
                p_oCn.Close()
                p_oCn.Dispose()
                p_oCn = Nothing
            Catch ex As OracleException
                Dim wsMsg As Str

                bHasErrors = True

                wsMsg = New Str()
                wsMsg.Add("DBクローズエラー")
                wsMsg.Add(GetDBErrMsg(ex))
                CMsg.Errors(wsMsg.Val)

                bHasErrors = False

                Return False
            End Try

            ' The field is cleared only once the connection has closed without error.
            p_oTS = Nothing

            Dim oRdr As OracleDataReader

            ' After Close, p_oReaders is Nothing until the next Open creates it again.
            For Each oRdr In p_oReaders.Values
                oRdr.Close()
                oRdr.Dispose()
            Next

            p_oReaders.Clear()
            p_oReaders = Nothing
            p_sPrevSql = Nothing
            Return True
        End If
    End Function

    ''' <summary>
    ''' CurIndex is ByRef, so a caller that passes a variable left at the default gets back the name
    ''' actually used. Opening a name that is already in use closes the previous reader first, so
    ''' each name holds at most one reader.
    ''' </summary>
    Public Overrides Function OpenCur(ByVal SQL As String, Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
        If bHasErrors Then

        Else
            If CurIndex = pC_sDefaultCurIndex Then
                CurIndex = CApp.ExeName()
            End If

            If p_oReaders.ContainsKey(CurIndex) Then
                CloseCur(CurIndex)
            End If

            p_sPrevSql = SQL
            Dim oCom = New OracleCommand(SQL, p_oCn)
            oCom.CommandType = CommandType.Text
            Dim rd As OracleDataReader
            Try
                rd = oCom.ExecuteReader()

            Catch ex As OracleException
                Dim sMsg As Str
                bHasErrors = True
                sMsg = New Str()
                sMsg.Add("DBカーソルオープンエラー")
                sMsg.Add(GetDBErrMsg(ex))
                CMsg.Errors(sMsg)
                bHasErrors = False
                Return False
            End Try

            ' Reached only when ExecuteReader succeeded. After a failure the name has no entry,
            ' because any earlier reader under it was already closed.
            p_oReaders.Add(CurIndex, rd)

            Return True
        End If
    End Function

    ''' <summary>
    ''' The name must have been opened by OpenCur. Indexing a Dictionary with a missing key throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public Overrides Function CloseCur(Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
        If bHasErrors Then
        Else
            If CurIndex = pC_sDefaultCurIndex Then
                CurIndex = CApp.ExeName()
            End If

            p_oReaders(CurIndex).Close()
            p_oReaders(CurIndex).Dispose()
            p_oReaders(CurIndex) = Nothing
            p_oReaders.Remove(CurIndex)

            Return True
        End If
    End Function

    '------------------------------------------------------------------------------
    '機能：１レコードを取得し値を保持する。opencur/fetchが不必要。
    '引数：SQL     (I)取得するSQL文

    '戻値：True:正常取得　False:該当レコードなし
    '********************
    Public Overrides Function GetRecord(ByVal SQL As String, Optional ByVal weWithSchema As IDB.enum_WithSchema = IDB.enum_WithSchema.No) As Boolean
        ' Unlike OpenCur, the reader is kept only in a local variable, so a single-row read never
        ' disturbs a named cursor. The values stay in Cols after the reader is closed.
        If bHasErrors Then

        Else
            p_sPrevSql = SQL
            Dim oCom = New OracleCommand(SQL, p_oCn)
            oCom.CommandType = CommandType.Text
            Dim rd As OracleDataReader
            Try
                rd = oCom.ExecuteReader()

            Catch ex As OracleException
                Dim sMsg As Str
                bHasErrors = True
                sMsg = New Str()
                sMsg.Add("DB GetRecord エラー")
                sMsg.Add(GetDBErrMsg(ex))
                CMsg.Errors(sMsg)
                bHasErrors = False
                Return False
            End Try

            ' Only the first row is read. When there is no row, SetCols is not called, so Cols
            ' still hold the previous row. The reader and its command are closed either way.
            If rd.Read() = False Then
                rd.Close() : oCom.Dispose()
                Return False
            End If

            SetCols(rd)
            rd.Close() : oCom.Dispose()

            Return True
        End If
    End Function

    ''' <summary>
    ''' Advances the named reader by one row and copies that row into Cols. It returns False at the
    ''' end of the rows and leaves the reader in the dictionary until CloseCur or Close closes it.
    ''' </summary>
    Public Overrides Function Fetch(Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
        If bHasErrors Then

        Else
            If CurIndex = pC_sDefaultCurIndex Then
                CurIndex = CApp.ExeName()
            End If

            Dim rd As OracleDataReader = p_oReaders(CurIndex)

            If rd.Read() = False Then
                Return False
            End If

            SetCols(rd)

            Return True
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the column set from the reader's current row and picks a setter by the name of the
    ''' provider-specific field type. For example, a NUMBER column arrives as OracleDecimal and is
    ''' stored through Num, and a DATE arrives as OracleDate and is stored as text. A type missing
    ''' from the list is added with its name only and no value set.
    ''' </summary>
    Protected Sub SetCols(ByVal reader As OracleDataReader)
        ' The field is initialised where it is declared; this check only matters if it has been
        ' set to Nothing.
        If IsNothing(p_oCols) Then
            p_oCols = New CDic(Of String, CDBOraCol)
        End If

        p_oCols.Clear()

        For i As Integer = 0 To reader.FieldCount - 1
            Dim oCol = New CDBOraCol
            oCol.ColumnName = reader.GetName(i)
            ' A NULL column is marked NULL and added like the others, so Cols(index) keeps the
            ' reader's ordinals.
            If reader.IsDBNull(i) Then
                oCol.SetNull()
            Else
                Dim wColType As Type = reader.GetProviderSpecificFieldType(i)
                Dim wTypeName As String = wColType.ToString
                Select Case wTypeName
                    Case "Oracle.DataAccess.Types.OracleString"
                        oCol.Str = reader.GetString(i)
                    Case "Oracle.DataAccess.Types.OracleDecimal"
                        ' The conversion to Double rounds values that have more significant digits
                        ' than a Double holds.
                        oCol.Num = CDbl(reader.GetOracleDecimal(i))
                    Case "Oracle.DataAccess.Types.OracleDate"
                        ' The text is formatted with the invariant culture in exactly the pattern
                        ' the DateYMDHMS setter parses, so that setter accepts it.
                        oCol.DateYMDHMS = reader.GetDateTime(i).ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    Case "Oracle.DataAccess.Types.OracleBlob"
                        Dim oBlob As Oracle.DataAccess.Types.OracleBlob = _
                            reader.GetOracleBlob(i)
                        ' The LOB and BFILE wrappers keep the provider object itself. Their data
                        ' is read later through GetStream.
                        oCol.BLob = New CDBOraBLob(oBlob)
                    Case "Oracle.DataAccess.Types.OracleClob"
                        Dim oClob As Oracle.DataAccess.Types.OracleClob = _
                            reader.GetOracleClob(i)
                        oCol.CLob = New CDBOraCLob(oClob)
                    Case "Oracle.DataAccess.Types.OracleBFile"
                        Dim oBfile As Oracle.DataAccess.Types.OracleBFile = _
                            reader.GetOracleBFile(i)
                        oCol.BFile = New CDBOraBFile(oBfile)
                End Select
            End If
            p_oCols.Add(oCol.ColumnName, oCol)
        Next

    End Sub

    '------------------------------------------------------------------------------
    '機能 :直前の処理の SQL を返す。
    '引数 :なし

    '戻値 :上記、または Nothing
    '********************
    Public Overrides Function GetPrevSql() As String
        GetPrevSql = p_sPrevSql
    End Function

    '------------------------------------------------------------------------------
    '機能 : トランザクション定義
    '********************
    Public Overrides Sub BeginTS()
        ' Does nothing while a transaction is open, so repeated calls share the first transaction.
        If IsNothing(p_oTS) = False Then
        Else
            p_oTS = p_oCn.BeginTransaction()
        End If
    End Sub

    ''' <summary>
    ''' Must follow BeginTS: with p_oTS Nothing, the call raises NullReferenceException. The same
    ''' applies to RollBackTS.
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
    ''' A statement that affects zero rows, such as an UPDATE matching nothing, returns False with
    ''' no message shown. Provider errors show a message and also return False.
    ''' </summary>
    Public Overrides Function Execute(ByVal SQL As String) As Boolean

        If bHasErrors Then

        Else
            p_sPrevSql = SQL
            Try
                Dim oCom = New OracleCommand(SQL, p_oCn)
                Dim n As Integer = oCom.ExecuteNonQuery()
                If n = 0 Then
                    Return False
                End If
            Catch ex As OracleException
                Dim sMsg As Str
                bHasErrors = True
                sMsg = New Str()
                sMsg.Add("DB Execute エラー")
                sMsg.Add(GetDBErrMsg(ex))
                CMsg.Errors(sMsg)
                bHasErrors = False
                Return False
            End Try

            Return True
        End If
    End Function

    ''' <summary>
    ''' The format is passed through Str.setDBStr into the TO_CHAR format argument. The value is
    ''' read from the SYSD alias after GetRecord, which replaces Cols. With the default format the
    ''' result is a 10-character date text, and a failed read returns "".
    ''' </summary>
    Public Overrides Function getSysDate(Optional ByRef wi_sFmt As String = "YYYY/MM/DD") As String

        If bHasErrors Then
            Return ""
        Else
            Dim wFmt As New Str(wi_sFmt)
            Dim sSQL As String
            Dim sStatus As Boolean
            Try
                sSQL = ""
                sSQL &= " SELECT TO_CHAR(SYSDATE," & wFmt.setDBStr() & ") SYSD FROM DUAL "

                sStatus = GetRecord(sSQL)
                If Not sStatus Then
                    CMsg.Errors("DB日付取得エラー")
                    Return ""
                End If
            Catch ex As Exception
                bHasErrors = True
                CMsg.Errors(ex)
                bHasErrors = False
            End Try

            ' The CDBOraCol result becomes a String through its widening operator, which returns
            ' Str.Val.
            Return p_oCols.Item("SYSD")
        End If
    End Function

    ''' <summary>
    ''' Gives OpenCur and CloseCur a dictionary even before Open, which replaces it with a new one.
    ''' </summary>
    Public Sub New()
        p_oReaders = New Dictionary(Of String, OracleDataReader)
    End Sub


#Region "実行系（非問い合わせ）"

    Protected Property oExecGrpSql() As List(Of String)
        Get
            Return p_oExecGrpSql
        End Get
        Set(ByVal value As List(Of String))
            p_oExecGrpSql = value
        End Set
    End Property

    Public Overrides Sub ExecGrpInit()
        oExecGrpSql = New List(Of String)()
    End Sub

    Public Overrides Sub ExecGrpAdd(ByVal wSql As String)
        p_oExecGrpSql.Add(wSql)
    End Sub

    ''' <summary>
    ''' Joins the queued statements into one BEGIN … END block, adding a semicolon to each and
    ''' skipping those for which Str.IsSP is True. For example, queued statements A and B are sent
    ''' as BEGIN, A;, B;, END, each on its own line.
    ''' </summary>
    Public Overrides Function ExecGrp() As Boolean
        Dim wSql As New CSql
        wSql.Add("BEGIN")
        For Each oSql As String In oExecGrpSql
            If Str.IsSP(oSql) Then
                Continue For
            End If

            wSql.Add(oSql & ";")
        Next
        wSql.Add("END")

        ' This comparison relies on CSql.Add ending each line with vbCrLf. When no statement is
        ' kept, ExecGrp returns True without calling the database and leaves the queue as it is.
        If wSql = "BEGIN" & vbCrLf & "END" & vbCrLf Then
            Return True
        End If

        Dim wSt As Boolean = Execute(wSql)
        ' The queue is cleared whatever Execute returned, so a failed group is not retried by the
        ' next ExecGrp.
        oExecGrpSql.Clear()
        Return wSt
    End Function
#End Region

#Region "ADO"
    ''' <summary>
    ''' Each ADO helper binds to the current connection and returns a new object that the caller
    ''' owns.
    ''' </summary>
    Public Overrides Function getDataAdapter(ByVal wsSql As String) As System.Data.Common.DbDataAdapter
        Return New OracleDataAdapter(wsSql, p_oCn)
    End Function
#End Region
    Public Overrides Function getSqlCommandBuilder(ByVal woDataAdapter As System.Data.Common.DbDataAdapter) As System.Data.Common.DbCommandBuilder
        ' The adapter must be an OracleDataAdapter. CType throws InvalidCastException for any
        ' other type.
        Return New OracleCommandBuilder(CType(woDataAdapter, OracleDataAdapter))
    End Function

    Public Overrides Function getSqlCommand(Optional ByVal wsSql As String = "") As System.Data.Common.DbCommand
        Return New OracleCommand(wsSql, p_oCn)
    End Function
    Public Overrides Function getSqlParameter() As System.Data.Common.DbParameter
        Return New OracleParameter
    End Function
    Public Overrides Function GetNoNullSP() As Str
        Return New Str(" ")
    End Function
    ''' <summary>
    ''' The result depends only on whether a transaction object is held.
    ''' </summary>
    Public Overrides Function GetTransactionStatus() As IDB.enum_TransactionStatus

        If IsNothing(oTs) = False Then
            Return IDB.enum_TransactionStatus.InTransaction
        End If
        Return IDB.enum_TransactionStatus.No
    End Function

    Public Overrides Function GetDBCol() As IDBCol
        Return New CDBOraCol()
    End Function

    ''' <summary>
    ''' Records which setter last filled a CDBOraCol, so getBufferVal knows how to render its value.
    ''' </summary>
    Public Enum enum_DBColType
        Number
        Str
        Date_enum
        OraBFile
        OraBLob
        OraCLob
    End Enum

End Class

''' <summary>
''' Holds one value in p_oVal with a null flag and a type tag, and each setter updates all three
''' together. On a NULL column the text getters return "" and Num returns 0.
''' </summary>
Public Class CDBOraCol
    Inherits IDBCol

    Private p_eColType As CDBOracle.enum_DBColType
    Public Overrides Property Str() As Str
        Get
            ' A Str value is returned as it is and a Double goes through ToString. Anything else
            ' goes through CStr, which covers the date text stored by the date setters.
            If p_bNull Then
                Return ""
            End If
            If TypeOf (p_oVal) Is Str Then
                Return CType(p_oVal, Str)
            ElseIf TypeOf (p_oVal) Is Double Then
                Return p_oVal.ToString
            Else
                Return CStr(p_oVal)
            End If
        End Get
        Set(ByVal value As Str)
            p_oVal = value
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.Str
        End Set
    End Property
    Public Overrides Property Num() As Double
        Get
            If p_bNull Then
                Return 0
            End If

            ' A value stored by another setter is converted with CDbl, so this getter depends on
            ' that value converting to a number.
            Return CDbl(p_oVal)
        End Get
        Set(ByVal value As Double)
            p_oVal = value
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.Number
        End Set
    End Property

    Public Property DateYMD() As Str
        Get
            If p_bNull Then
                Return ""
            End If

            ' Read after DateYMDHMS was set, only the date part is given.
            Return Strings.Left(CType(p_oVal, String), 10)
        End Get
        Set(ByVal value As Str)
            ' ParseExact throws FormatException unless the text matches the pattern exactly, so
            ' invalid dates are rejected before anything is stored.
            Dim dt As DateTime
            dt = DateTime.ParseExact(
                           value, "yyyy/MM/dd",
                           System.Globalization.DateTimeFormatInfo.InvariantInfo,
                           System.Globalization.DateTimeStyles.None)
            p_oVal = dt.ToString("yyyy/MM/dd")
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.Date_enum
        End Set
    End Property
    Public Property DateHMS() As Str
        Get
            If p_bNull Then
                Return ""
            End If

            ' Read after DateYMDHMS was set, only the time part is given.
            Return Strings.Right(CType(p_oVal, String), 8)
        End Get
        Set(ByVal value As Str)
            Dim dt As DateTime
            dt = DateTime.ParseExact(
                           value, "HH:mm:ss",
                           System.Globalization.DateTimeFormatInfo.InvariantInfo,
                           System.Globalization.DateTimeStyles.None)
            p_oVal = dt.ToString("HH:mm:ss")
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.Date_enum
        End Set
    End Property
    Public Property DateYMDHMS() As Str
        Get
            If p_bNull Then
                Return ""
            End If

            Return CType(p_oVal, String)
        End Get
        Set(ByVal value As Str)
            Dim dt As DateTime
            dt = DateTime.ParseExact(
                           value, "yyyy/MM/dd HH:mm:ss",
                           System.Globalization.DateTimeFormatInfo.InvariantInfo,
                           System.Globalization.DateTimeStyles.None)
            p_oVal = dt.ToString("yyyy/MM/dd HH:mm:ss")
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.Date_enum
        End Set
    End Property

    Public Property BLob() As CDBOraBLob
        Get
            ' Unlike the text getters, this has no null check, and CType throws
            ' InvalidCastException if the stored value is not a CDBOraBLob. BLob, CLob and BFile
            ' all behave this way.
            BLob = CType(p_oVal, CDBOraBLob)
        End Get
        Set(ByVal value As CDBOraBLob)
            p_oVal = value
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.OraBLob
        End Set
    End Property

    Public Property CLob() As CDBOraCLob
        Get
            CLob = CType(p_oVal, CDBOraCLob)
        End Get
        Set(ByVal value As CDBOraCLob)
            p_oVal = value
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.OraCLob
        End Set
    End Property

    Public Property BFile() As CDBOraBFile
        Get
            BFile = CType(p_oVal, CDBOraBFile)
        End Get
        Set(ByVal value As CDBOraBFile)
            p_oVal = value
            p_bNull = False
            p_eColType = CDBOracle.enum_DBColType.OraBFile
        End Set
    End Property

    Public Function Type() As CDBOracle.enum_DBColType
        Return p_eColType
    End Function

    ''' <summary>
    ''' Both operators go through the Str getter, so a NULL column converts to "".
    ''' </summary>
    Public Shared Widening Operator CType(ByVal wi_oStr As CDBOraCol) As String
        Return wi_oStr.Str.Val
    End Operator

    Public Shared Widening Operator CType(ByVal wi_oStr As CDBOraCol) As Str
        Return wi_oStr.Str
    End Operator


    ''' <summary>
    ''' Text, date and number columns are rendered by their own getters, while LOB, BFILE and
    ''' untyped columns give "".
    ''' </summary>
    Public Overrides ReadOnly Property getBufferVal() As String
        Get
            Dim ret As String

            If Type() = CDBOracle.enum_DBColType.Str Then
                ret = Me.Str.Val
            ElseIf Type() = CDBOracle.enum_DBColType.Date_enum Then
                ret = Me.DateYMDHMS.Val
            ElseIf Type() = CDBOracle.enum_DBColType.Number Then
                ret = Me.Num.ToString
            Else
                ret = ""
            End If

            Return ret
        End Get
    End Property
End Class

''' <summary>
''' GetStream copies the file's bytes from Value into a new MemoryStream on each call.
''' </summary>
Public Class CDBOraBFile
    Private p_oBFile As Oracle.DataAccess.Types.OracleBFile
    Public Sub New(ByRef oBFile As Oracle.DataAccess.Types.OracleBFile)
        p_oBFile = oBFile
    End Sub
    Public Function GetStream() As System.IO.MemoryStream
        Return New System.IO.MemoryStream(p_oBFile.Value)
    End Function
End Class

''' <summary>
''' GetStream returns the provider's OracleClob object itself rather than a stream copy.
''' </summary>
Public Class CDBOraCLob
    Private p_oCLob As Oracle.DataAccess.Types.OracleClob

    Public Function GetStream() As Oracle.DataAccess.Types.OracleClob
        Return p_oCLob
    End Function
    Public Sub New(ByRef oCLob As Oracle.DataAccess.Types.OracleClob)
        p_oCLob = oCLob
    End Sub
End Class

''' <summary>
''' GetStream copies the LOB's bytes from Value into a new MemoryStream on each call.
''' </summary>
Public Class CDBOraBLob
    Private p_oBLob As Oracle.DataAccess.Types.OracleBlob

    Public Sub New(ByRef oBLob As Oracle.DataAccess.Types.OracleBlob)
        p_oBLob = oBLob
    End Sub

    Public Function GetStream() As System.IO.MemoryStream
        Return New System.IO.MemoryStream(p_oBLob.Value)
    End Function
End Class
