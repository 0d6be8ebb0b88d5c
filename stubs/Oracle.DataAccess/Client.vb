' Stand-in for the Oracle client ODP.NET (Oracle.DataAccess.Client) and the Oracle server, which can't
' be had here. Only the members CDBOracle calls; each hands the work on to Npgsql against the local
' PostgreSQL: HOST and SERVICE_NAME of the Oracle connection string give the host and the database,
' and the Oracle dialect CDBOracle sends (SYSDATE, FROM DUAL, BEGIN ... END blocks) is turned into
' PostgreSQL's.
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace Oracle.DataAccess.Client

    Public Class OracleError
        Public Property Number As Integer
        Public Property Message As String
        Public Property Source As String
    End Class

    Public Class OracleException
        Inherits DbException
        Public ReadOnly Property Errors As New List(Of OracleError)
        Public Sub New(ByVal ex As Exception)
            MyBase.New(ex.Message, ex)
            Dim iNumber As Integer = 0
            ' Number holds the digits of the PostgreSQL SQLSTATE, not the ORA- number ODP.NET
            ' gives: 23505 stays 23505 and 42P01 becomes 421, while any exception that is not a
            ' PostgresException gives 0.
            If TypeOf ex Is PostgresException Then Integer.TryParse(Regex.Replace(CType(ex, PostgresException).SqlState, "\D", ""), iNumber)
            Errors.Add(New OracleError With {.Number = iNumber, .Message = ex.Message, .Source = ex.Source})
        End Sub
        ''' <summary>Runs a call on PostgreSQL and raises its failures as OracleException.</summary>
        Friend Shared Function Run(Of T)(ByVal f As Func(Of T)) As T
            Try
                Return f()
            Catch ex As NpgsqlException
                Throw New OracleException(ex)
            Catch ex As InvalidOperationException
                Throw New OracleException(ex)
            End Try
        End Function
    End Class

    Public Class OracleConnection
        Inherits DbConnection
        Friend ReadOnly oPg As New NpgsqlConnection
        Private p_sConnStr As String = ""

        Public Overrides Property ConnectionString As String
            Get
                Return p_sConnStr
            End Get
            Set(value As String)
                p_sConnStr = value
                ' Only HOST, SERVICE_NAME, User Id and Password are read from the Oracle string,
                ' and a missing key gives an empty value; PORT and every other keyword are
                ' dropped, so Npgsql connects on its default port.
                Dim oB As New NpgsqlConnectionStringBuilder
                oB.Host = Part("HOST")
                oB.Database = Part("SERVICE_NAME")
                oB.Username = Part("User Id")
                oB.Password = Part("Password")
                oPg.ConnectionString = oB.ConnectionString
            End Set
        End Property
        Private Function Part(ByVal sKey As String) As String
            Dim m As Match = Regex.Match(p_sConnStr, "\b" & sKey & "\s*=\s*([^;()]*)", RegexOptions.IgnoreCase)
            Return m.Groups(1).Value.Trim()
        End Function

        Public Overrides ReadOnly Property Database As String
            Get
                Return oPg.Database
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return oPg.DataSource
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return oPg.ServerVersion
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return oPg.State
            End Get
        End Property
        Public Overrides Sub ChangeDatabase(databaseName As String)
            oPg.ChangeDatabase(databaseName)
        End Sub
        Public Overrides Sub Open()
            OracleException.Run(Function()
                                    oPg.Open()
                                    Return True
                                End Function)
        End Sub
        Public Overrides Sub Close()
            oPg.Close()
        End Sub
        Public Shadows Function BeginTransaction() As OracleTransaction
            Return CType(BeginDbTransaction(IsolationLevel.ReadCommitted), OracleTransaction)
        End Function
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return New OracleTransaction(Me, OracleException.Run(Function() oPg.BeginTransaction(isolationLevel)))
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OracleCommand("", Me)
        End Function
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then oPg.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class OracleTransaction
        Inherits DbTransaction
        Private ReadOnly p_oCn As OracleConnection
        Private ReadOnly p_oPg As NpgsqlTransaction
        Friend Sub New(ByVal oCn As OracleConnection, ByVal oPg As NpgsqlTransaction)
            p_oCn = oCn
            p_oPg = oPg
        End Sub
        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return p_oPg.IsolationLevel
            End Get
        End Property
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return p_oCn
            End Get
        End Property
        Public Overrides Sub Commit()
            p_oPg.Commit()
        End Sub
        Public Overrides Sub Rollback()
            p_oPg.Rollback()
        End Sub
    End Class

    Public Class OracleParameter
        Inherits NpgsqlParameter
    End Class

    Public Class OracleCommand
        Inherits DbCommand
        Private ReadOnly p_oPg As New NpgsqlCommand
        Private p_oCn As OracleConnection
        Private p_oTs As DbTransaction

        Public Sub New()
        End Sub
        Public Sub New(ByVal sSql As String, ByVal oCn As OracleConnection)
            CommandText = sSql
            DbConnection = oCn
        End Sub

        ''' <summary>The Oracle dialect that CDBOracle sends, in PostgreSQL's words.</summary>
        Private Shared Function ToPostgres(ByVal sSql As String) As String
            ' For example, SELECT SYSDATE FROM DUAL becomes SELECT LOCALTIMESTAMP followed by a
            ' space; any other Oracle syntax passes through unchanged.
            Dim s As String = Regex.Replace(sSql, "\bSYSDATE\b", "LOCALTIMESTAMP", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\s+FROM\s+DUAL\b", " ", RegexOptions.IgnoreCase)
            ' A text that is one whole BEGIN ... END block becomes an anonymous PostgreSQL block:
            ' BEGIN x; END; gives DO $oracle_block$ BEGIN x; END; $oracle_block$. Unlike an Oracle
            ' block, a DO block takes no bind parameters and its body must be PL/pgSQL.
            If Regex.IsMatch(s, "^\s*BEGIN\b[\s\S]*\bEND\s*;?\s*$", RegexOptions.IgnoreCase) Then
                s = "DO $oracle_block$ " & s.TrimEnd().TrimEnd(";"c) & "; $oracle_block$"
            End If
            Return s
        End Function

        Public Overrides Property CommandText As String
            Get
                ' Gives back the translated text, not the text that was set, unlike ODP.NET.
                Return p_oPg.CommandText
            End Get
            Set(value As String)
                p_oPg.CommandText = ToPostgres(value)
            End Set
        End Property
        Public Overrides Property CommandTimeout As Integer
            Get
                Return p_oPg.CommandTimeout
            End Get
            Set(value As Integer)
                p_oPg.CommandTimeout = value
            End Set
        End Property
        Public Overrides Property CommandType As CommandType
            Get
                Return p_oPg.CommandType
            End Get
            Set(value As CommandType)
                p_oPg.CommandType = value
            End Set
        End Property
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
            Get
                Return p_oPg.UpdatedRowSource
            End Get
            Set(value As UpdateRowSource)
                p_oPg.UpdatedRowSource = value
            End Set
        End Property
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return p_oCn
            End Get
            Set(value As DbConnection)
                p_oCn = CType(value, OracleConnection)
                p_oPg.Connection = If(p_oCn Is Nothing, Nothing, p_oCn.oPg)
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return p_oPg.Parameters
            End Get
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return p_oTs
            End Get
            Set(value As DbTransaction)
                p_oTs = value
            End Set
        End Property
        Public Overrides Sub Cancel()
            p_oPg.Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OracleParameter
        End Function
        Public Shadows Function ExecuteReader() As OracleDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), OracleDataReader)
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return OracleException.Run(Function() New OracleDataReader(p_oPg.ExecuteReader(behavior)))
        End Function
        Public Overrides Function ExecuteNonQuery() As Integer
            Return OracleException.Run(Function() p_oPg.ExecuteNonQuery())
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Return OracleException.Run(Function() p_oPg.ExecuteScalar())
        End Function
    End Class

    Public Class OracleDataAdapter
        Inherits DbDataAdapter
        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Public Sub New(ByVal sSql As String, ByVal oCn As OracleConnection)
            SelectCommand = New OracleCommand(sSql, oCn)
        End Sub
        Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub
    End Class

    Public Class OracleCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(ByVal oDA As OracleDataAdapter)
            DataAdapter = oDA
        End Sub
        Protected Overrides Sub ApplyParameterInfo(parameter As DbParameter, row As System.Data.DataRow, statementType As System.Data.StatementType, whereClause As Boolean)
        End Sub
        Protected Overrides Function GetParameterName(parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal
        End Function
        Protected Overrides Function GetParameterName(parameterName As String) As String
            Return parameterName
        End Function
        Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
            ' Placeholders come out as @p followed by the ordinal, the form Npgsql reads, where
            ' ODP.NET's builder writes Oracle's colon form.
            Return "@p" & parameterOrdinal
        End Function
        Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
            Dim oDA As OracleDataAdapter = CType(adapter, OracleDataAdapter)
            ' Called with the old adapter when it is let go, and with the new one before it is set.
            If adapter Is DataAdapter Then
                RemoveHandler oDA.RowUpdating, AddressOf OnRowUpdating
            Else
                AddHandler oDA.RowUpdating, AddressOf OnRowUpdating
            End If
        End Sub
        Private Sub OnRowUpdating(sender As Object, e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

    '''<summary>
    '''Oracle keeps any number of readers open on one connection; PostgreSQL one at a time. So the
    '''reader takes every row at once and frees the connection.
    '''</summary>
    Public Class OracleDataReader
        Inherits DbDataReader
        Private ReadOnly p_sNames As New List(Of String)
        Private ReadOnly p_oTypes As New List(Of Type)
        Private ReadOnly p_oRows As New List(Of Object())
        Private ReadOnly p_oSchema As DataTable
        Private ReadOnly p_iRecordsAffected As Integer
        Private p_iRow As Integer = -1
        Private p_bClosed As Boolean

        Friend Sub New(ByVal oPg As NpgsqlDataReader)
            For i As Integer = 0 To oPg.FieldCount - 1
                p_sNames.Add(oPg.GetName(i))
                p_oTypes.Add(oPg.GetFieldType(i))
            Next
            If oPg.FieldCount > 0 Then p_oSchema = oPg.GetSchemaTable()
            Do While oPg.Read()
                Dim oValues(oPg.FieldCount - 1) As Object
                oPg.GetValues(oValues)
                p_oRows.Add(oValues)
            Loop
            oPg.Close()
            p_iRecordsAffected = oPg.RecordsAffected
        End Sub

        '''<summary>Oracle gives unquoted names in capitals.</summary>
        Public Overrides Function GetName(ordinal As Integer) As String
            Return p_sNames(ordinal).ToUpperInvariant()
        End Function
        Public Overrides Function GetProviderSpecificFieldType(ordinal As Integer) As Type
            Dim t As Type = p_oTypes(ordinal)
            If t Is GetType(String) OrElse t Is GetType(Char) Then Return GetType(Types.OracleString)
            If t Is GetType(DateTime) Then Return GetType(Types.OracleDate)
            If t Is GetType(Byte()) Then Return GetType(Types.OracleBlob)
            If Type.GetTypeCode(t) >= TypeCode.SByte AndAlso Type.GetTypeCode(t) <= TypeCode.Decimal Then Return GetType(Types.OracleDecimal)
            Return t
        End Function
        Public Function GetOracleDecimal(ByVal i As Integer) As Types.OracleDecimal
            Return New Types.OracleDecimal(Convert.ToDecimal(GetValue(i)))
        End Function
        Public Function GetOracleBlob(ByVal i As Integer) As Types.OracleBlob
            Return New Types.OracleBlob(CType(GetValue(i), Byte()))
        End Function
        Public Function GetOracleClob(ByVal i As Integer) As Types.OracleClob
            Return New Types.OracleClob(GetString(i))
        End Function
        Public Function GetOracleBFile(ByVal i As Integer) As Types.OracleBFile
            Return New Types.OracleBFile(CType(GetValue(i), Byte()))
        End Function

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return p_sNames.Count
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return p_oRows.Count > 0
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return p_bClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return p_iRecordsAffected
            End Get
        End Property
        Public Overrides Sub Close()
            ' Only sets the flag, where ODP.NET throws InvalidOperationException on a closed
            ' reader; here Read and the getters keep working on the rows already held.
            p_bClosed = True
        End Sub
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Dim b As Byte() = CType(GetValue(ordinal), Byte())
            If buffer Is Nothing Then Return b.Length
            Dim n As Integer = CInt(Math.Min(length, b.Length - dataOffset))
            Array.Copy(b, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Dim c As Char() = GetString(ordinal).ToCharArray()
            If buffer Is Nothing Then Return c.Length
            Dim n As Integer = CInt(Math.Min(length, c.Length - dataOffset))
            Array.Copy(c, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return GetProviderSpecificFieldType(ordinal).Name
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return p_oTypes(ordinal)
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return CType(GetValue(ordinal), Guid)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            ' A name that is not found gives -1 here, unlike ODP.NET, which throws
            ' IndexOutOfRangeException; Item(name) then fails later, inside GetValue.
            Return p_sNames.FindIndex(Function(s) String.Equals(s, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            Return p_oSchema
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal))
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return p_oRows(p_iRow)(ordinal)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            Array.Copy(p_oRows(p_iRow), values, n)
            Return n
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function
        Public Overrides Function NextResult() As Boolean
            ' Always False, because the constructor keeps only the first result set; ODP.NET moves
            ' on to the next one when a command returns several.
            Return False
        End Function
        Public Overrides Function Read() As Boolean
            If p_iRow < p_oRows.Count Then p_iRow += 1
            Return p_iRow < p_oRows.Count
        End Function
    End Class
End Namespace
