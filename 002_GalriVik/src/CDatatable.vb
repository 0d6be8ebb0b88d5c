' Wraps DataTable so it fills itself from a SQL select through the application's data adapter and
' remembers that statement. Update later rebuilds an adapter from the same statement with a
' command builder and writes changes back. A string indexer reads and writes cells by column name
' and row index, converting text for Decimal columns. A DataView subclass offers the same indexer,
' read-only, over view rows.
Imports System.ComponentModel
''' <summary>
''' Datatable
''' </summary>
''' <remarks></remarks>
Public Class CDatatable
    Inherits DataTable

    ''' <summary>
    ''' Select文
    ''' </summary>
    ''' <remarks></remarks>
    Private p_sSql As String
    ''' <summary>
    ''' Select文
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property sSql() As String
        Get
            Return p_sSql
        End Get
        Set(ByVal value As String)
            p_sSql = value
        End Set
    End Property

    ''' <summary>
    ''' 列名で値取得
    ''' </summary>
    ''' <param name="wsColName">列名用Prameter</param>
    ''' <param name="iIndex">行インデックス用Parameter</param>
    ''' <value>値</value>
    ''' <returns>値</returns>
    ''' <remarks></remarks>
    Default Public Property v(ByVal wsColName As String, Optional ByVal iIndex As Integer = 0) As String
        Get
            ' The cell comes back as text; a DBNull cell gives an empty string, and a row index
            ' past the last row raises an exception.
            Return Me.Rows(iIndex).Item(wsColName).ToString
        End Get
        Set(ByVal value As String)

            ' Decimal columns cannot take arbitrary text, so a value for which Str.IsSP is true is
            ' stored as DBNull and any other value goes through Str.S2Dbl; every other column type
            ' takes the string as given.
            If Me.Columns.Item(wsColName).DataType.Equals(GetType(Decimal)) Then
                If Str.IsSP(value) Then
                    Me.Rows(iIndex).Item(wsColName) = DBNull.Value
                Else
                    Me.Rows(iIndex).Item(wsColName) = Str.S2Dbl(value)
                End If
            Else
                Me.Rows(iIndex).Item(wsColName) = value
            End If

        End Set

    End Property


    Public Enum enum_GetSchema
        Yes
        No
    End Enum
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Datatable　Select
    ''' </summary>
    ''' <param name="wsSql"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal wsSql As String, Optional ByVal weGetSchema As enum_GetSchema = enum_GetSchema.Yes)
        Fill(wsSql, weGetSchema)
    End Sub

    ''' <summary>
    ''' データテーブルに値を入れる
    ''' </summary>
    ''' <param name="wsSql">Select SQL</param>
    ''' <remarks></remarks>
    Public Sub Fill(ByVal wsSql As String, Optional ByVal weGetSchema As enum_GetSchema = enum_GetSchema.Yes)
        Dim oAd As System.Data.Common.DbDataAdapter = CApp.DB.getDataAdapter(wsSql)
        If weGetSchema = enum_GetSchema.Yes Then
            ' AddWithKey brings primary key information into the schema; without it
            ' (enum_GetSchema.No) the command builder in Update may be unable to generate update
            ' and delete commands.
            oAd.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey
        End If

        oAd.Fill(Me)

        ' The statement is stored after the fill so Update can recreate an adapter over exactly
        ' the same select.
        Me.sSql = wsSql
    End Sub

    ''' <summary>
    ''' データテーブルを更新する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Update()
        Dim oAd As System.Data.Common.DbDataAdapter = CApp.DB.getDataAdapter(Me.sSql)
        ' oCb is not used afterwards; a command builder created over oAd supplies the insert,
        ' update and delete commands that oAd.Update needs for the changed rows.
        Dim oCb As System.Data.Common.DbCommandBuilder = CApp.DB.getSqlCommandBuilder(oAd)
        oAd.Update(Me)
    End Sub
    ''' <summary>
    ''' データ行の件数を返す
    ''' </summary>
    ''' <returns>データ行の件数</returns>
    ''' <remarks></remarks>
    Public Function Count() As Integer
        Count = Me.Rows.Count
    End Function
End Class

''' <summary>
''' Dataview
''' </summary>
''' <remarks></remarks>
Public Class CDataview
    Inherits DataView
    ''' <summary>
    ''' 列名インデックスで値取得　セット
    ''' </summary>
    ''' <param name="wsColName">列名Parameter</param>
    ''' <param name="iIndex">行インデックスParameter</param>
    ''' <value>値</value>
    ''' <returns>値</returns>
    ''' <remarks></remarks>
    Default Public Overloads ReadOnly Property v(ByVal wsColName As String, Optional ByVal iIndex As Integer = 0) As String
        Get
            ' Rows are read through the view, so iIndex counts positions after the view's sort and
            ' filter, not positions in the underlying table.
            Return MyBase.Item(iIndex).Item(wsColName).ToString
        End Get

    End Property

    Public Sub New(ByVal woDt As DataTable)
        MyBase.New(woDt)
    End Sub


End Class
