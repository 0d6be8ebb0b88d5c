Imports System.Data.Common

''' <summary>
''' Contract for a database backend: cursor reads by name, single-row reads, statements run singly
''' or in groups, one transaction, and access to the current row's columns.
''' </summary>
Public MustInherit Class IDB
    Public Enum enum_TransactionStatus
        InTransaction
        No
    End Enum

    ''' <summary>
    ''' Placeholder cursor name used in the optional parameters; CDBPostgreSQL replaces it with
    ''' CApp.ExeName() before use.
    ''' </summary>
    Protected Const pC_sDefaultCurIndex As String = "DefCur"
    Public Enum enum_WithSchema
        Yes
        No
    End Enum
    ''' <summary>
    ''' Columns of the most recently read row, looked up by name or by position.
    ''' </summary>
    Default Public MustOverride ReadOnly Property Cols(ByVal sKey As String) As IDBCol
    Default Public MustOverride ReadOnly Property Cols(ByVal wiIndex As Integer) As IDBCol

    Public MustOverride Function OpenCur(ByVal SQL As String, Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
    Public MustOverride Function CloseCur(Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
    Public MustOverride Function GetRecord(ByVal SQL As String, Optional ByVal weWithSchema As enum_WithSchema = enum_WithSchema.No) As Boolean
    Public MustOverride Function Fetch(Optional ByRef CurIndex As String = pC_sDefaultCurIndex) As Boolean
    Public MustOverride Function GetPrevSql() As String
    Public MustOverride Sub BeginTS()
    Public MustOverride Sub CommitTS()
    Public MustOverride Sub RollBackTS()
    Public MustOverride Function Execute(ByVal SQL As String) As Boolean
    Public MustOverride Function getSysDate(Optional ByRef wi_sFmt As String = "YYYY/MM/DD") As String

    Public MustOverride Function Close() As Boolean
    Public MustOverride Property bHasErrors() As Boolean

    ''' <summary>
    ''' Group use runs in this order: ExecGrpInit, then ExecGrpAdd for each statement, then ExecGrp.
    ''' </summary>
    Public MustOverride Sub ExecGrpInit()
    Public MustOverride Sub ExecGrpAdd(ByVal sSql As String)
    Public MustOverride Function ExecGrp() As Boolean
    Public MustOverride Function getDataAdapter(ByVal wsSql As String) As DbDataAdapter
    Public MustOverride Function getSqlCommandBuilder(ByVal woDataAdapter As DbDataAdapter) As DbCommandBuilder
    Public MustOverride Function getSqlCommand(Optional ByVal wsSql As String = "") As DbCommand
    Public MustOverride Function getSqlParameter() As DbParameter
    Public MustOverride Function GetNoNullSP() As Str

    Public MustOverride Function GetTransactionStatus() As enum_TransactionStatus

    Public MustOverride Function ColsCount() As Integer
    Public MustOverride Function ColsContainsColumn(ByVal wsColumnName As String) As Boolean
    Public MustOverride Function GetDBCol() As IDBCol

    ''' <summary>
    ''' CDBPostgreSQLCol does not record this type; it uses CDBPostgreSQL.enum_DBColType, which adds
    ''' Text.
    ''' </summary>
    Public Enum enum_DBColType
        Number
        Str
        Date_enum
    End Enum
End Class

''' <summary>
''' One column value of a row, carried with its null state; implementations supply the Str and Num
''' views.
''' </summary>
Public MustInherit Class IDBCol
    Inherits DataColumn
    Protected p_sDbColTypeName As String
    Protected p_oVal As Object
    Protected p_bNull As Boolean
    Public sSelect As String
    Public sSelectInside As String
    Public iDispLength As Integer
    Public eZenkaku As enum_Zenkaku
    Public Enum enum_Zenkaku
        Yes
        No
        Unknown
    End Enum

    Public MustOverride Property [Str]() As Str
    Public MustOverride Property [Num]() As Double
    ''' <summary>
    ''' Rounds with Num.Round(0) and then Math.Round before narrowing. A null column holds Nothing,
    ''' which CDbl turns into 0, so this gives 0 where Num gives NaN.
    ''' </summary>
    Function lNum() As Long
        Dim ONum As New Num(CDbl(p_oVal))
        Return CType(Math.Round(ONum.Round(0)), Long)
    End Function
    ''' <summary>
    ''' Uses the same rounding; a value outside the Integer range throws OverflowException on the
    ''' conversion.
    ''' </summary>
    Function iNum() As Integer
        Dim ONum As New Num(CDbl(p_oVal))
        Return CType(Math.Round(ONum.Round(0)), Integer)
    End Function

    Public MustOverride ReadOnly Property getBufferVal() As String

    Property sDbColTypeName() As String
        Get
            Return p_sDbColTypeName
        End Get
        Set(ByVal Value As String)
            p_sDbColTypeName = Value
        End Set
    End Property
    ''' <summary>
    ''' Clears the value but leaves any recorded type as it was.
    ''' </summary>
    Public Sub SetNull()
        p_bNull = True
        p_oVal = Nothing
    End Sub
    Public Function IsNull() As Boolean
        Return p_bNull
    End Function
    ''' <summary>
    ''' A missing column converts to an empty string instead of throwing.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal a As IDBCol) As String
        If IsNothing(a) Then Return ""
        Return (a.Str.Val)
    End Operator
End Class
