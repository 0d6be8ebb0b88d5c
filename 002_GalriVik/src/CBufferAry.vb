' Keeps rows of string values per column (the CColAry entries in oCol) paired index for index with
' the DataTable oDt, and moves values between screen control lines, these buffers and the
' database. Read fills oDt from SQL, sets key and updatable flags on the columns, then
' setDataTable copies every row into the buffers. ScnToBuff, the Item setters and addrow mirror
' buffer changes into oDt, so buffer row n and oDt row n stay the same row. Update sends oDt
' through a data adapter, using either generated commands (UpdateFullAuto) or DELETE/UPDATE/INSERT
' text built here (UpdateSingleTable). Deletion either marks row indexes that are applied at
' update time, or removes the row at once and keeps a database row aside until the next update.
Imports System.Windows.Forms.Control.ControlCollection
Imports System.Windows.Forms

Public Class CBufferAry
    Inherits CIForm
    ''' <summary>
    ''' Count of buffer rows in use, which is also the index the next addrow creates; RedimBuff,
    ''' Clear and setDataTable overwrite it.
    ''' </summary>
    Private p_iRowCnt As Integer


    '削除モード設定
    Public Enum enum_DelteMode
        ''' <summary>
        ''' DeleteData removes the row from the buffers and oDt at once; DeleteMark and GetDeleteFlg
        ''' do nothing in this mode.
        ''' </summary>
        BufferDelete
        ''' <summary>
        ''' DeleteMark only toggles the row index in oDeleteIndex, and the marked oDt rows are
        ''' deleted when an update runs; DeleteData does nothing in this mode.
        ''' </summary>
        DeleteMark
    End Enum
    Private p_eDeleteMode As enum_DelteMode
    ''' <summary>
    ''' Handlers get the buffer row first and the screen line second, although BuffToScn and
    ''' ScnToBuff take the screen line as their first argument.
    ''' </summary>
    Public Delegate Sub evt_BuffToScnEventHandler(ByVal sender As CBufferAry, ByVal iBLine As Integer, ByVal iSLine As Integer)
    Public Event evt_BuffToScn As evt_BuffToScnEventHandler
    Public Delegate Sub evt_ScnToBuffEventHandler(ByVal sender As CBufferAry, ByVal iBLine As Integer, ByVal iSLine As Integer)
    Public Event evt_ScnToBuff As evt_ScnToBuffEventHandler
    ''' <summary>
    ''' bValidFlg is passed by reference, so a handler can change the result that ValidBuff returns;
    ''' evt_ValidLine does the same for ValidLine.
    ''' </summary>
    Public Delegate Sub evt_ValidBuffEventHandler(ByVal sender As CBufferAry, ByVal iBLine As Integer, ByRef bValidFlg As Boolean)
    Public Event evt_ValidBuff As evt_ValidBuffEventHandler
    Public Delegate Sub evt_ValidLineEventHandler(ByVal sender As CBufferAry, ByVal iSLine As Integer, ByRef bValidFlg As Boolean)
    Public Event evt_ValidLine As evt_ValidLineEventHandler
    Public Delegate Sub evt_GetBuffFromDBEventHandler(ByVal sender As CBufferAry, ByVal iBLine As Integer)
    Public Event evt_GetBuffFromDB As evt_GetBuffFromDBEventHandler
    Public Property eDeleteMode() As enum_DelteMode
        Get
            Return p_eDeleteMode
        End Get
        Set(ByVal value As enum_DelteMode)
            p_eDeleteMode = value
        End Set
    End Property
    ''' <summary>
    ''' Column buffers are stored in oCol under the ID given to AddCol, so Me(ID) is that column's
    ''' CColAry.
    ''' </summary>
    Default Public ReadOnly Property oColAryByID(ByVal wiID As Integer) As CColAry
        Get
            Return CType(Me.oCol(wiID), CColAry)
        End Get
    End Property
    Public Property iRowCnt() As Integer
        Get
            Return p_iRowCnt
        End Get
        Set(ByVal Value As Integer)
            p_iRowCnt = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter grows the buffer as needed: with iRowCnt 2 and iIndex 4, addrow runs three times,
    ''' creating rows 2, 3 and 4 before the value is written. A column with a DB name also gets the
    ''' value in oDt, but only when it differs from what the row already holds.
    ''' </summary>
    Public Property Item(ByVal ID As Integer, ByVal iIndex As Integer) As String
        Get
            Return CType(Me.oCol(ID), CColAry).sBufferVal(iIndex)
        End Get
        Set(ByVal value As String)
            Do While iRowCnt <= iIndex
                addrow()
            Loop
            Me(ID).sBufferVal(iIndex) = value
            If Not Str.IsSP(Me.oCol(ID).sDBColName) AndAlso oDt.Rows(iIndex).Item(Me.oCol(ID).sDBColName).ToString <> value Then
                oDt.Rows(iIndex).Item(Me.oCol(ID).sDBColName) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Adds one blank row to every column buffer and one new row to oDt, so both collections grow
    ''' together; the oDt row is in the Added state and an update inserts it.
    ''' </summary>
    Friend Sub addrow()
        ' iRowCnt is the row count: after Clear it is 0, so the first added row gets index 0.
        Dim i As Integer = iRowCnt
        iRowCnt = iRowCnt + 1
        Dim oRow As DataRow = oDt.NewRow
        For Each oCol As CColAry In Me.oCol
            oCol.sBufferVal(i) = ""
            If Not Str.IsSP(oCol.sDBColName) _
                And oCol.eDBPrimarykey = CCol.enum_DBPrimarykey.Yes Then
                '主キー初期化 すでに値が入っている場合は、初期化しなくても元の値が入る
                oRow.Item(oCol.sDBColName) = ""
            End If
        Next
        ' The row is added only after its key columns are set to "", so it never enters oDt with
        ' those fields unset.
        oDt.Rows.Add(oRow)
    End Sub
    ''' <summary>
    ''' Resolves the key to a column ID through oColData.KeyFromItem and then uses the ID overload,
    ''' so the same growth and oDt mirroring apply.
    ''' </summary>
    Public Property Item(ByVal Key As String, ByVal iIndex As Integer) As String
        Get
            Dim wiID As Integer = Me.oColData.KeyFromItem(Key)
            Return Me.Item(wiID, iIndex)
        End Get
        Set(ByVal value As String)
            Dim wiID As Integer = Me.oColData.KeyFromItem(Key)
            Me.Item(wiID, iIndex) = value
        End Set
    End Property
    ''' <summary>
    ''' The column type is passed on to the base class; without a second argument the buffer uses
    ''' mark-then-delete-on-update.
    ''' </summary>
    Sub New(Optional ByVal wi_oColenum As System.Type = Nothing, _
            Optional ByVal weDeleteMode As enum_DelteMode = enum_DelteMode.DeleteMark)
        MyBase.New(wi_oColenum)
        eDeleteMode = weDeleteMode
    End Sub
    ''' <summary>
    ''' Each On method only raises its event; the transfer methods below call them after every
    ''' column has been handled.
    ''' </summary>
    Sub OnBuffToScn(ByVal iBline As Integer, ByVal iSLine As Integer)
        RaiseEvent evt_BuffToScn(Me, iBline, iSLine)
    End Sub
    Sub OnScnToBuff(ByVal iBline As Integer, ByVal iSLine As Integer)
        RaiseEvent evt_ScnToBuff(Me, iBline, iSLine)
    End Sub
    Sub OnValidBuff(ByVal iBLine As Integer, ByRef bValidFlg As Boolean)
        RaiseEvent evt_ValidBuff(Me, iBLine, bValidFlg)
    End Sub
    Sub OnValidLine(ByVal iSLine As Integer, ByRef bValidFlg As Boolean)
        RaiseEvent evt_ValidLine(Me, iSLine, bValidFlg)
    End Sub
    Sub OnGetBuffFromDB(ByVal iBline As Integer)
        RaiseEvent evt_GetBuffFromDB(Me, iBline)
    End Sub
    ''' <summary>
    ''' Sets the lock flag for one control line in every column, including columns with no control.
    ''' </summary>
    Sub LockLine(ByVal iCtlIndex As Integer, ByVal value As Boolean)
        Dim wobjCAry As CColAry
        For Each wobjCAry In oCol
            ' Lockプロパティをセット
            wobjCAry.Lock(iCtlIndex) = value
        Next
    End Sub
    ''' <summary>
    ''' Returns the row count, not the last index: three rows give 3.
    ''' </summary>
    Function getMaxBuff() As Integer
        Return iRowCnt
    End Function
    ''' <summary>
    ''' Resizes every column buffer and the row count together; oDt is not touched here, which
    ''' DeleteData relies on when it removes the oDt row itself.
    ''' </summary>
    Sub RedimBuff(ByVal iMaxBuff As Integer)
        Dim oColAry As CColAry
        For Each oColAry In oCol
            oColAry.RedimBuff(iMaxBuff)
        Next
        iRowCnt = iMaxBuff
    End Sub
    ''' <summary>
    ''' Besides the column buffers, this drops pending deletions, both the marked indexes and the
    ''' rows kept for BufferDelete, so none of them reach a later update.
    ''' </summary>
    Sub Clear()
        Dim oColAry As CColAry
        For Each oColAry In oCol
            oColAry.Clear()
        Next
        MyBase.Clear()
        ' 0 rows: addrow then starts at index 0, and getDataTable adds no rows.
        iRowCnt = 0
        oDeleteIndex.Clear()
        p_oDeletedDt = Nothing
    End Sub
    ''' <summary>
    ''' Each column writes its buffer row into its control on the given line, and then evt_BuffToScn
    ''' is raised.
    ''' </summary>
    Sub BuffToScn(ByVal iCtlIndex As Integer, ByVal iBuffIndex As Integer)
        Dim oColAry As CColAry
        For Each oColAry In oCol
            oColAry.setCtlFromBuffer(iCtlIndex, iBuffIndex)
        Next
        OnBuffToScn(iBuffIndex, iCtlIndex)
    End Sub
    ''' <summary>
    ''' The oDt check is reached only when the column has a DB name and oDt has the row: with 3 rows
    ''' in oDt, index 2 is mirrored and index 3 is not. A value equal to the one in the row is not
    ''' written again.
    ''' </summary>
    Sub ScnToBuff(ByVal iCtlIndex As Integer, ByVal iBuffIndex As Integer)
        Dim oColAry As CColAry
        For Each oColAry In oCol
            oColAry.setBufferFromCtl(iCtlIndex, iBuffIndex)
            If Not Str.IsSP(oColAry.sDBColName) And oDt.Rows.Count >= iBuffIndex + 1 _
                    AndAlso oDt.Rows.Item(iBuffIndex).Item(oColAry.sDBColName).ToString <> oColAry.sBufferVal(iBuffIndex) Then
                oDt(oColAry.sDBColName, iBuffIndex) = oColAry.sBufferVal(iBuffIndex)
            End If
        Next
        OnScnToBuff(iBuffIndex, iCtlIndex)
    End Sub
    ''' <summary>
    ''' Each column fills its buffer row through setBufferFromDB, and then evt_GetBuffFromDB is
    ''' raised for that row.
    ''' </summary>
    Sub getBuffFromDB(ByVal iBuffIndex As Integer)
        Dim oColAry As CColAry
        For Each oColAry In oCol
            oColAry.setBufferFromDB(iBuffIndex)
        Next
        OnGetBuffFromDB(iBuffIndex)
    End Sub
    ''' <summary>
    ''' Returns True as soon as any column holds a non-blank value at the row. It returns False if
    ''' every column is blank, or if a column's buffer is shorter than the index before a non-blank
    ''' value is found. Handlers may then change the result.
    ''' </summary>
    Function ValidBuff(ByVal iBuffIndex As Integer) As Boolean
        Dim oColAry As CColAry
        ValidBuff = False
        For Each oColAry In oCol
            If oColAry.sBuffer.Length - 1 < iBuffIndex Then
                '画面上のコントロールがバッファにない
                ValidBuff = False
                Exit For
            End If
            If Not Str.IsSP(oColAry.sBufferVal(iBuffIndex)) Then
                ValidBuff = True
                Exit For
            End If
        Next
        OnValidBuff(iBuffIndex, ValidBuff)
    End Function
    ''' <summary>
    ''' Same test as ValidBuff, but it reads the controls on one screen line and skips columns that
    ''' have no control.
    ''' </summary>
    Function ValidLine(ByVal iCtlIndex As Integer) As Boolean
        Dim oColAry As CColAry
        ValidLine = False
        For Each oColAry In oCol
            If IsNothing(oColAry.oCtl) Then
                'コントロールにはない
            ElseIf Not Str.IsSP(oColAry.sCtlVal(iCtlIndex)) Then
                ValidLine = True
                Exit For
            End If
        Next
        OnValidLine(iCtlIndex, ValidLine)
    End Function
    ''' <summary>
    ''' Copies one row over another in every column buffer; oDt is left as it is.
    ''' </summary>
    Sub CopyBuff(ByVal iFromIndex As Integer, ByVal iToIndex As Integer)
        Dim oColAry As CColAry
        For Each oColAry In oCol
            oColAry.sBufferVal(iToIndex) = oColAry.sBufferVal(iFromIndex)
        Next
    End Sub
    ''' <summary>
    ''' The DB type comes from the control: Date_enum or EDate give Date_enum, Num gives Number, and
    ''' anything else, including no control, stays Str. The column name is looked up in oColData, so
    ''' the ID must already be registered there.
    ''' </summary>
    Overloads Sub AddCol(ByVal ID As Integer, _
                         Optional ByVal oCtl As CCtlAry = Nothing, _
                         Optional ByVal DBColName As String = "", _
                         Optional ByVal weDBAttribute As CCol.enum_DBAttribute = CCol.enum_DBAttribute.DBUpdateable)
        Dim weColType As IDB.enum_DBColType = IDB.enum_DBColType.Str
        If TypeOf oCtl Is IBaseCtl_KeypressCtrl Then
            Dim IC As IBaseCtl_KeypressCtrl = oCtl
            If IC.eType = enum_CBaseCtl_StrType.Date_enum Or _
               IC.eType = enum_CBaseCtl_StrType.EDate Then
                weColType = IDB.enum_DBColType.Date_enum
            ElseIf IC.eType = enum_CBaseCtl_StrType.Num Then
                weColType = IDB.enum_DBColType.Number
            End If
        End If
        Dim CColaryTmp As New CColAry(weColType, oColData(ID), ID, oCtl, DBColName, weDBAttribute)
        oCol.Add(ID, CColaryTmp)
    End Sub
    ''' <summary>
    ''' Registers ColName only when the ID is new; an existing name for the ID is kept.
    ''' </summary>
    Overloads Sub AddCol(ByVal wiID As Integer, _
                         ByVal ColName As String, _
                         Optional ByVal oCtl As CCtlAry = Nothing, _
                         Optional ByVal DBColName As String = "", _
                         Optional ByVal weDBAttribute As CCol.enum_DBAttribute = CCol.enum_DBAttribute.DBUpdateable)
        If Not oColData.ContainsKey(wiID) Then
            oColData.Add(wiID, ColName)
        End If
        AddCol(wiID, oCtl, DBColName, weDBAttribute)
    End Sub
    ''' <summary>
    ''' Picks an ID one below the smallest existing key: keys {1, 5} give 0, and keys {-2, 3} give
    ''' -3. With no keys at all the result is Integer.MaxValue - 1.
    ''' </summary>
    Overloads Sub AddCol(ByVal ColName As String, _
                         Optional ByVal oCtl As CCtlAry = Nothing, _
                         Optional ByVal DBColName As String = "", _
                         Optional ByVal weDBAttribute As CCol.enum_DBAttribute = CCol.enum_DBAttribute.DBUpdateable)
        'コントロールのみ
        Dim ikeyMin As Integer = Integer.MaxValue
        Dim iTempKey As Integer
        For Each iTempKey In oColData.oDic.Keys
            If iTempKey < ikeyMin Then ikeyMin = iTempKey
        Next
        ikeyMin = ikeyMin - 1
        oColData.Add(ikeyMin, ColName)
        AddCol(ikeyMin, oCtl, DBColName, weDBAttribute)
    End Sub
    ''' <summary>
    ''' Builds a separate table whose columns are named by sName: dates stay strings, numbers become
    ''' Double and the rest are strings. Every buffer row up to iRowCnt is copied, so a non-blank
    ''' numeric value must convert to Double.
    ''' </summary>
    Function getDataTable() As DataTable
        Dim oTableTmp As DataTable = New DataTable
        Dim oC As CColAry
        For Each oC In oCol
            Select Case oC.eColType
                Case GalriVik.IDB.enum_DBColType.Date_enum
                    oTableTmp.Columns.Add(oC.sName, GetType(System.String))
                Case GalriVik.IDB.enum_DBColType.Number
                    oTableTmp.Columns.Add(oC.sName, GetType(System.Double))
                Case GalriVik.IDB.enum_DBColType.Str
                    oTableTmp.Columns.Add(oC.sName, GetType(System.String))
            End Select
        Next
        Dim i As Integer
        For i = 0 To iRowCnt - 1
            Dim oRowTmp As DataRow = oTableTmp.NewRow
            For Each oC In oCol
                ' An empty number (a new row) goes in as NULL.
                oRowTmp.Item(oC.sName) = If(oC.eColType = GalriVik.IDB.enum_DBColType.Number AndAlso Str.IsSP(oC.sBufferVal(i)), DBNull.Value, CObj(oC.sBufferVal(i)))
            Next
            oTableTmp.Rows.Add(oRowTmp)
        Next
        '全項目に変更がない状態にする
        oTableTmp.AcceptChanges()
        getDataTable = oTableTmp
    End Function

    ''' <summary>
    ''' SELECT結果を連れたDatatableを引数にバッファーに連れていきます
    ''' </summary>
    ''' <param name="oTB"></param>
    ''' <remarks></remarks>
    Public Overrides Sub setDataTable(ByVal oTB As DataTable)
        ' The row count is taken from the table. Each column reads its value by DB column name
        ' first, then by buffer name, and is blank otherwise. DBNull becomes "" through ToString.
        iRowCnt = oTB.Rows.Count
        For i As Integer = 0 To iRowCnt - 1
            Dim ORw As DataRow = oTB.Rows(i)
            For Each oCola As CColAry In Me.oCol
                If Not Str.IsSP(oCola.sDBColName) AndAlso oTB.Columns.Contains(oCola.sDBColName) Then
                    oCola.sBufferVal(i) = ORw.Item(oCola.sDBColName).ToString
                ElseIf oTB.Columns.Contains(oCola.sName) Then
                    ' A table from getDataTable (a sorted list) names its columns as the buffer does.
                    oCola.sBufferVal(i) = ORw.Item(oCola.sName).ToString
                Else
                    oCola.sBufferVal(i) = ""
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds one string per row from its key values, separated by vbNullChar, so ("ab","c") and
    ''' ("a","bc") stay distinct. At the first repeat it reports both rows 1-based and returns
    ''' False: rows 1 and 4 equal give "行5と2". When no key is known it returns True.
    ''' </summary>
    Function DuplicateCheck() As Boolean
        'メモリー上で主キーの重複をチェックする関数です。
        If IsNothing(Me.oPK) Then Return True
        '主キーに該当する行の内容データテーブルから取得
        Dim wLPkOrder As New List(Of String)
        Dim i As Integer
        For i = 0 To (Me.oPK.Length - 1)
            wLPkOrder.Add(Me.oPK(i).ColumnName)
        Next
        '主キー全行取得
        Dim oD As New Dictionary(Of String, Integer)
        Dim wstr As String
        Dim j As Integer
        For j = 0 To (Me.oDt.Rows.Count - 1)
            ' Deleted rows are skipped because their current values can no longer be read.
            If Me.oDt.Rows(j).RowState = DataRowState.Deleted Then Continue For
            wstr = ""
            For Each k As String In wLPkOrder
                wstr = wstr & Me.oDt.Rows(j).Item(k).ToString & vbNullChar
            Next
            If oD.ContainsKey(wstr) Then
                Dim sMsg As String = "行" & j + 1 & "と" & oD.Item(wstr) + 1 & "が重複しています。"
                CMsg.SetMsg(sMsg, CMsg.Enum_ErrLevel.Info)
                Return False
            Else
                '重複行でない、追加
                oD.Add(wstr, j)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Marked rows are deleted from the highest index down: for marks {1, 3}, row 3 goes first.
    ''' Deleting an Added row removes it from the collection, so going downward keeps the lower
    ''' indexes valid. The adapter is built from sSql, the query Read last used.
    ''' </summary>
    Public Overrides Function UpdateFullAuto() As Boolean
        If IsNothing(Me.oDt) Then
            Return False
        Else
            Dim odbBuilder As System.Data.Common.DbCommandBuilder
            Dim odbDataAdapter As System.Data.Common.DbDataAdapter
            Dim iDeleteRow As Integer
            '-----------------------------
            '削除マークモードの場合更新前に削除実施。
            If Me.eDeleteMode = enum_DelteMode.DeleteMark Then
                For Each iDeleteRow In Me.oDeleteIndex.sortReverse
                    Me.oDt.Rows(iDeleteRow).Delete()
                Next
            End If
            odbDataAdapter = CApp.DB.getDataAdapter(Me.sSql)
            odbBuilder = CApp.DB.getSqlCommandBuilder(odbDataAdapter)
            ' The adapter picks the insert, update or delete command for each row from its
            ' RowState. Rows removed in BufferDelete mode are deleted first.
            If Not IsNothing(p_oDeletedDt) Then odbDataAdapter.Update(p_oDeletedDt) : p_oDeletedDt = Nothing
            odbDataAdapter.Update(Me.oDt)
            ' Indices in oDeleteIndex refer to rows as they were before the update, so they are
            ' dropped once saved, and the rows deleted by it leave the buffer too.
            If Me.oDeleteIndex.Count > 0 Then Me.setDataTable(Me.oDt)
            Me.oDeleteIndex.Clear()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds its own DELETE, UPDATE and INSERT commands for sUpdateTableName, keyed on the columns
    ''' flagged as primary key. It returns False without an update when oDt is missing, when the
    ''' table name is blank, or when eUpdateMode is not SingleTable.
    ''' </summary>
    Public Overrides Function UpdateSingleTable() As Boolean
        If IsNothing(Me.oDt) Then
            Return False
        End If
        If Str.IsSP(Me.sUpdateTableName) Then
            Dim sMsg As String = "更新モードでシングルテーブルが指定されていますが、更新テーブルが設定されていません。sUpdateTableNameを設定してください。"
            CMsg.Errors(sMsg)
            Return False
        End If
        Dim iDeleteRow As Integer


        '-----------------------------
        '削除モードの場合削除
        If Me.eDeleteMode = enum_DelteMode.DeleteMark Then
            For Each iDeleteRow In Me.oDeleteIndex.sortReverse
                Me.oDt.Rows(iDeleteRow).Delete()
            Next
        End If
        ' In the wrong mode only an error message is shown, and the function ends with the Boolean
        ' default, False.
        If Me.eUpdateMode <> enum_UpdateMode.SingleTable Then
            Dim sMsg As String = "更新モードでシングルテーブルが指定されていないのにシングルテーブル更新がコールされました。"
            CMsg.Errors(sMsg)
        Else
            '-----------------------------
            '更新用変数定義
            Dim oD As System.Data.Common.DbDataAdapter
            Dim opr As System.Data.Common.DbParameter
            Dim ocmd As System.Data.Common.DbCommand
            Dim oDelSql As CSql
            Dim oInsUpdSql As CSql
            Dim oWhereSql As CSql
            Dim oColAryTemp As CColAry
            Dim oInsUpdColAryTemp As CColAry
            Dim oInsColAryTemp As CColAry
            Dim iSqlLastRowStartPoint As Integer

            '-----------------------------
            '初期化
            oD = CApp.DB.getDataAdapter(Me.sSql)
            oDelSql = New CSql
            ocmd = CApp.DB.getSqlCommand("")

            '-----------------------------
            'テーブル全削除用設定
            oDelSql.Clear()
            oDelSql.Add("DELETE FROM " & Me.sUpdateTableName)
            oWhereSql = New CSql
            ' The always-true start lets every key condition begin with AND: keys A and B give
            ' "WHERE 1 = 1", "AND A = @W_…", "AND B = @W_…".
            oWhereSql.Add("WHERE 1 = 1")

            '-----------------------------
            '削除用キーコマンド構築
            For Each oColAryTemp In Me.oCol
                If oColAryTemp.eDBPrimarykey = CCol.enum_DBPrimarykey.Yes Then
                    ' Key values are named @W_..., apart from the values an UPDATE sets.
                    oWhereSql.Add("AND " & oColAryTemp.sDBColName & " = @W_" & oColAryTemp.sName)
                    opr = CApp.DB.getSqlParameter
                    opr.ParameterName = "@W_" & oColAryTemp.sName
                    opr.SourceColumn = oColAryTemp.sDBColName
                    ' Original values make the WHERE clause find the row by its key as it was
                    ' loaded, even after the key was edited in the buffer.
                    opr.SourceVersion = DataRowVersion.Original
                    ocmd.Parameters.Add(opr)
                End If
            Next
            oDelSql.Add(oWhereSql)
            'Delete文の末尾に;が入る
            iSqlLastRowStartPoint = oDelSql.InStrRev(vbCrLf)
            oDelSql.Left(iSqlLastRowStartPoint - 1)
            ocmd.CommandText = oDelSql
            oD.DeleteCommand = ocmd

            '-----------------------------
            'Update文構築
            ocmd = CApp.DB.getSqlCommand("")
            oInsUpdSql = oDelSql
            ' The SQL object is set up again as an UPDATE for the same table; the DELETE text was
            ' already copied into its command above.
            oInsUpdSql.InitIns(Me.sUpdateTableName, CSql.enum_InsMode.UPDATE, "")
            For Each oInsUpdColAryTemp In Me.oCol
                ' Only updatable columns get a SET parameter named "@" plus the buffer name, which
                ' reads the row's current value.
                If oInsUpdColAryTemp.eDBUpdateable = CCol.enum_DBUpdateable.Yes Then
                    oInsUpdSql.AddInsCol(oInsUpdColAryTemp.sDBColName, "@" & oInsUpdColAryTemp.sName)
                    opr = CApp.DB.getSqlParameter
                    opr.SourceColumn = oInsUpdColAryTemp.sDBColName
                    opr.ParameterName = "@" & oInsUpdColAryTemp.sName
                    ocmd.Parameters.Add(opr)
                End If
            Next
            ' The UPDATE reuses the key WHERE clause built for the DELETE, with its values as loaded.
            For Each oKey As System.Data.Common.DbParameter In oD.DeleteCommand.Parameters
                opr = CApp.DB.getSqlParameter
                ' Name, source column and version are copied, so the UPDATE's key parameters also
                ' read the original key values.
                opr.ParameterName = oKey.ParameterName : opr.SourceColumn = oKey.SourceColumn : opr.SourceVersion = oKey.SourceVersion
                ocmd.Parameters.Add(opr)
            Next
            ' The UPDATE text is the SET part followed by the same key WHERE text used for the
            ' DELETE.
            ocmd.CommandText = oInsUpdSql.getSql & vbCrLf & oWhereSql.Val
            oD.UpdateCommand = ocmd

            '-----------------------------
            'Insert文構築
            ocmd = CApp.DB.getSqlCommand("")


            oInsUpdSql.Clear()
            ' The INSERT uses the same updatable columns and parameter names as the UPDATE, with
            ' no WHERE clause.
            oInsUpdSql.InitIns(Me.sUpdateTableName, CSql.enum_InsMode.INSERT, "")
            For Each oInsColAryTemp In Me.oCol
                If oInsColAryTemp.eDBUpdateable = CCol.enum_DBUpdateable.Yes Then
                    oInsUpdSql.AddInsCol(oInsColAryTemp.sDBColName, "@" & oInsColAryTemp.sName)
                    opr = CApp.DB.getSqlParameter
                    opr.SourceColumn = oInsColAryTemp.sDBColName
                    opr.ParameterName = "@" & oInsColAryTemp.sName
                    ocmd.Parameters.Add(opr)
                End If
            Next
            ocmd.CommandText = oInsUpdSql.getSql
            oD.InsertCommand = ocmd
            ' As in UpdateFullAuto, rows removed in BufferDelete mode go first, then the rest of
            ' oDt.
            If Not IsNothing(p_oDeletedDt) Then oD.Update(p_oDeletedDt) : p_oDeletedDt = Nothing
            oD.Update(Me.oDt)
            ' Indices in oDeleteIndex refer to rows as they were before the update, so they are
            ' dropped once saved, and the rows deleted by it leave the buffer too.
            If Me.oDeleteIndex.Count > 0 Then Me.setDataTable(Me.oDt)
            Me.oDeleteIndex.Clear()
            Return True
        End If
    End Function


    ''' <summary>
    ''' Shifts every later row up one place and drops the last: with 4 rows and iLLine 1, rows 2 and
    ''' 3 are copied to 1 and 2, then the buffer shrinks to 3.
    ''' </summary>
    Sub DeleteData(ByVal iLLine As Integer)
        If Me.eDeleteMode = enum_DelteMode.DeleteMark Then Exit Sub
        Dim iMaxTempBuff As Integer = getMaxBuff()
        '-----------------------------
        '対象のデータを後ろから上に上書きして最終行を消す
        Dim i As Integer
        For i = iLLine To iMaxTempBuff - 1 - 1
            CopyBuff(i + 1, i)
        Next
        ' With no rows, Clear resets the buffer instead of resizing it.
        If iMaxTempBuff - 1 < 0 Then
            Me.Clear()
        Else
            RedimBuff(iMaxTempBuff - 1)
        End If
        '-----------------------------
        'データテーブルからの削除と同時に削除
        ' The row leaves oDt too, so buffer row n and oDt row n stay paired. A row read from the DB
        ' is kept, deleted, in p_oDeletedDt, and Update deletes it from the table.
        If IsNothing(p_oDeletedDt) Then p_oDeletedDt = oDt.Clone()
        ' A row added since loading was never stored, so it is only dropped. Any other row is
        ' copied with its original values and then deleted, so the adapter issues a DELETE for it.
        If oDt.Rows(iLLine).RowState <> DataRowState.Added Then
            p_oDeletedDt.ImportRow(oDt.Rows(iLLine))
            p_oDeletedDt.Rows(p_oDeletedDt.Rows.Count - 1).Delete()
        End If
        oDt.Rows.RemoveAt(iLLine)
    End Sub
    '付随:BufferDelete
    Private p_oDeletedDt As DataTable
    Function DeleteMark(ByVal wiLline As Integer) As Boolean
        '削除されている場合、削除フラグを下ろす
        If Me.eDeleteMode = enum_DelteMode.BufferDelete Then Return False
        If Me.oDeleteIndex.Contains(wiLline) Then
            Me.oDeleteIndex.Remove(wiLline)
            Return False
        Else
            Me.oDeleteIndex.Add(wiLline)
            Return True
        End If
    End Function
    '付随:DeleteMark
    Protected Property oDeleteIndex() As CList(Of Integer)
        Get
            Return p_oDeleteIndex
        End Get
        Set(ByVal value As CList(Of Integer))
            p_oDeleteIndex = value
        End Set
    End Property
    '付随:DeleteMark
    Private p_oDeleteIndex As New CList(Of Integer)
    ''' <summary>
    ''' True only when the row is marked; in BufferDelete mode there are no marks, so it is always
    ''' False.
    ''' </summary>
    Function GetDeleteFlg(ByVal wiLline As Integer) As Boolean
        'BufferDeleteエラー回避
        If Me.eDeleteMode = enum_DelteMode.BufferDelete Then Return False
        If Me.oDeleteIndex.Contains(wiLline) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only FullAuto and SingleTable run an update; any other mode returns False.
    ''' </summary>
    Public Overrides Function Update() As Boolean
        '継承Update関数をUpdateFullAuto , UpdateSingleTable で実行

        Select Case Me.eUpdateMode
            Case Is = enum_UpdateMode.FullAuto
                Return UpdateFullAuto()
            Case Is = enum_UpdateMode.SingleTable
                Return UpdateSingleTable()
        End Select
    End Function

    ''' <summary>
    ''' Reads the oDt row at the same index, which is the buffer row's state because the two are
    ''' kept paired.
    ''' </summary>
    ReadOnly Property eRowState(ByVal iIndex As Integer) As DataRowState
        Get
            Return oDt.Rows.Item(iIndex).RowState
        End Get
    End Property

    ''' <summary>
    ''' oDt.fillを行います
    ''' 参照先のoDt変わるので、メモリーデータには注意してください
    ''' </summary>
    ''' <param name="wsSql"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Read(ByVal wsSql As String)

        ' Clearing first drops old marks and pending deletions, which would otherwise point at
        ' rows of the previous table.
        Me.Clear()
        oDt = New CDatatable
        Dim oDa As System.Data.Common.DbDataAdapter
        oDa = CApp.DB.getDataAdapter(wsSql)
        ' AddWithKey also loads the key columns and column lengths from the database schema; both
        ' are used below.
        oDa.MissingSchemaAction = MissingSchemaAction.AddWithKey
        oDa.Fill(oDt)
        Dim oCa As CColAry
        Dim i As Integer '作業変数
        For Each oCa In Me.oCol
            If Str.IsSP(oCa.sDBColName) Then Continue For
            i = Me.oDt.Columns.Item(oCa.sDBColName).MaxLength
            ' Only a positive length is passed on, and only to controls that implement
            ' ICtlary_HasMaxLengh.
            If i > 0 Then
                If TypeOf (oCa.oCtl) Is ICtlary_HasMaxLengh Then
                    Dim ioCtl As ICtlary_HasMaxLengh
                    ioCtl = oCa.oCtl
                    ioCtl.iMaxLength = i
                End If
            End If
        Next
        ' In FullAuto mode a column is updatable exactly when it has a DB column name.
        If Me.eUpdateMode = enum_UpdateMode.FullAuto Then
            Dim oCaAuto As CColAry
            For Each oCaAuto In oCol
                'フルオートの場合は最初に読み込んだSQlの列のみ更新
                If Not Str.IsSP(oCaAuto.sDBColName) Then '列名なしは更新なし
                    oCaAuto.eDBUpdateable = CCol.enum_DBUpdateable.Yes
                Else
                    oCaAuto.eDBUpdateable = CCol.enum_DBUpdateable.No
                End If
            Next
        End If
        If Me.eUpdateMode = enum_UpdateMode.FullAuto And Not IsNothing(oDt.PrimaryKey) Then
            '全自動更新の場合抽出列+主キーのみ自動更新
            Me.oPK = Me.oDt.PrimaryKey
            Me.oDt.PrimaryKey = Nothing
            Dim ocola As CColAry
            Dim oD As CDic(Of String, CCol)
            oD = New CDic(Of String, CCol)
            For Each ocola In oCol
                If Not Str.IsSP(ocola.sDBColName) Then
                    oD.Add(ocola.sDBColName, ocola)
                End If
            Next
            Dim oDc As DataColumn
            For Each oDc In Me.oPK
                oD.Item(oDc.ColumnName).eDBPrimarykey = CCol.enum_DBPrimarykey.Yes
            Next
        ElseIf Me.eUpdateMode = enum_UpdateMode.SingleTable Then
            '全削除新規追加更新の場合２箇所追加。
            '1:主キー情報をSQL結果からDBの物に上書き
            Me.oDt.PrimaryKey = Nothing '最初にnothingにしないと例外が出る
            ' Collects the key columns in oCol order; ReDim Preserve grows the array by one for
            ' each key after the first.
            Dim odca(0) As DataColumn '主キーの入力委列
            Dim i2 As Integer '作業変数
            i2 = 0
            For Each ocola As CCol In oCol
                If ocola.eDBPrimarykey = CCol.enum_DBPrimarykey.Yes Then
                    ReDim Preserve odca(i2)
                    odca(i2) = oDt.Columns.Item(ocola.sDBColName)
                    i2 = i2 + 1
                End If
            Next
            ' With no key column there is no key to check.
            Me.oPK = If(i2 = 0, Nothing, odca)
        End If
        'バッファーにデータを連れていきます
        Me.setDataTable(oDt)
        ' The query is kept so that the update methods can build their adapters from it.
        Me.sSql = wsSql
    End Sub
End Class
