''' <summary>
''' Binds a set of form controls, each wrapped in a CCol under an integer ID, to the first row of a
''' DataTable loaded by SQL, and writes that row back under one of four update modes. Labels for the
''' IDs come from a map built from an enum type, so the enum must be set (normally through the
''' constructor) before AddCol registers columns. Read fills the table, copies row 0 into the column
''' buffers and, depending on the mode, marks updateable and key columns. The default Value property
''' and WriteBuff push edits back into row 0, and Update sends the row's pending insert, update or
''' delete through a data adapter. Clear empties the buffers and, unless the mode is NoUpdate,
''' replaces the rows with one new row, so the next Update inserts.
''' </summary>
Public Class CIForm
    ''' <summary>
    ''' Key columns of the loaded table: Read takes them from the schema in FullAuto mode and from
    ''' the columns flagged as keys in SingleTable mode.
    ''' </summary>
    Private p_oPK() As DataColumn
    Protected p_oColenum As System.Type
    ''' <summary>
    ''' Bound columns keyed by the ID given to AddCol; every loop in this class walks this
    ''' collection.
    ''' </summary>
    Protected p_oCol As New CDic(Of Integer, CCol)
    ''' <summary>
    ''' Maps an enum value to its member name, rebuilt each time oColEnum is set; AddCol reads the
    ''' entry for its ID here.
    ''' </summary>
    Protected p_oColData As New CDic(Of Integer, String)

    Protected p_oFrm As CForm

    Protected p_sSql As String
    ''' <summary>
    ''' Only row 0 of this table is read or written here; it is Nothing before the first Read and
    ''' after a Read in NoUpdate mode.
    ''' </summary>
    Protected p_oDt As CDatatable

    ''' <summary>
    ''' FullAuto writes through a command builder, SingleTable through hand-built commands on
    ''' sUpdateTableName, Manual leaves Update doing nothing, and NoUpdate makes Read drop the table
    ''' once the buffers are filled.
    ''' </summary>
    Public Enum enum_UpdateMode
        FullAuto
        SingleTable
        Manual
        NoUpdate
    End Enum
    Protected p_eUpdateMode As enum_UpdateMode

    'SingleTableの場合の書き込み先テーブル名
    Protected p_sUpdateTableName As String

    Public Property sUpdateTableName() As String
        Get
            Return p_sUpdateTableName
        End Get
        Set(ByVal value As String)
            p_sUpdateTableName = value
        End Set
    End Property
    Public Property eUpdateMode() As enum_UpdateMode
        Get
            Return p_eUpdateMode
        End Get
        Set(ByVal value As enum_UpdateMode)
            p_eUpdateMode = value
        End Set
    End Property
    Public Property sSql() As String
        Get
            Return p_sSql
        End Get
        Set(ByVal wsSql As String)
            p_sSql = wsSql
        End Set
    End Property

    Public Property oDt() As CDatatable
        Get
            Return p_oDt
        End Get
        Set(ByVal wodt As CDatatable)
            p_oDt = wodt
        End Set
    End Property

    Public Property oFrm() As CForm
        Get
            Return p_oFrm
        End Get
        Set(ByVal value As CForm)
            p_oFrm = value
        End Set
    End Property
  
    Public Property oPK() As DataColumn()
        Get
            Return p_oPK
        End Get
        Set(ByVal Value() As DataColumn)
            p_oPK = Value
        End Set
    End Property
    Public Property oColEnum() As System.Type
        Get
            Return p_oColenum
        End Get
        Set(ByVal Value As System.Type)
            ' A Nothing value is ignored, so the constructor's default keeps the previous type and
            ' map.
            If IsNothing(Value) Then Exit Property

            p_oColenum = Value
            oColData.Clear()
            Dim o As Object = Activator.CreateInstance(p_oColenum)
            ' The public static fields of an enum type are its members, so each one adds its value
            ' as key and its name as entry; a member Code = 3 makes oColData(3) = "Code".
            For Each jj As Reflection.FieldInfo In p_oColenum.GetFields(Reflection.BindingFlags.Static Or _
                                                Reflection.BindingFlags.Public Or _
                                                Reflection.BindingFlags.GetField)
                oColData.Add(jj.GetValue(o), jj.Name)
            Next
        End Set
    End Property

    Public Property oColData() As CDic(Of Integer, String)
        Get
            Return p_oColData
        End Get
        Set(ByVal Value As CDic(Of Integer, String))
            p_oColData = Value
        End Set
    End Property

    Public Overridable Property oCol() As CDic(Of Integer, CCol)
        Get
            Return p_oCol
        End Get
        Set(ByVal Value As CDic(Of Integer, CCol))
            p_oCol = Value
        End Set
    End Property

    ''' <summary>
    ''' A write also calls the text box's Check even when the value did not change, so that
    ''' validation runs on every assignment.
    ''' </summary>
    Public Default Property Value(ByVal ID As Integer) As Str
        Get
            Return oCol(ID).sVal
        End Get
        Set(ByVal Value As Str)
            If oCol(ID).sVal <> Value Then
                oCol(ID).sVal = Value
            End If
            ' In NoUpdate mode there is no table to write to.
            If Not Str.IsSP(oCol(ID).sDBColName) AndAlso Not IsNothing(oDt) Then
                oDt(oCol(ID).sDBColName, 0) = oCol(ID).sVal
            End If
            If TypeOf oCol(ID).oCtl Is CTextBox Then
                CType(oCol(ID).oCtl, CTextBox).Check()
            End If
        End Set
    End Property

    Public Sub New(Optional ByVal wi_oColenum As System.Type = Nothing)
        oColEnum = wi_oColenum
    End Sub

#Region "イベントProtectedプロシージャー"
    ''' <summary>
    ''' Handlers get the computed flag by reference, and the value they leave is what ValidBuff
    ''' returns.
    ''' </summary>
    Public Event evt_ValidBuff(ByVal sender As CIForm, ByRef bValidFlg As Boolean)
    Protected Sub OnValidBuff(ByRef wbValid As Boolean)
        'RaiseEventは直接呼び出さないこと
        RaiseEvent evt_ValidBuff(Me, wbValid)
    End Sub

    Public Event evt_ValidLine(ByVal sender As CIForm, ByRef bValidFlg As Boolean)
    Protected Sub OnValidLine(ByRef wbValid As Boolean)
        'RaiseEventは直接呼び出さないこと
        RaiseEvent evt_ValidLine(Me, wbValid)
    End Sub

#End Region

    ''' <summary>
    ''' Three columns with only one non-blank value gives True before the handlers run; all blank
    ''' gives False.
    ''' </summary>
    Public Function ValidBuff() As Boolean
        'データがひとつでもある時
        ValidBuff = False
        For Each jj As CCol In oCol
            If Str.IsSP(jj.sVal) Then Continue For
            ValidBuff = True
            Exit For
        Next
        Call OnValidBuff(ValidBuff)
    End Function
    ''' <summary>
    ''' Same test as ValidBuff, but on each control's live buffer value, so columns without a
    ''' control never count.
    ''' </summary>
    Public Function ValidLine() As Boolean
        'データがひとつでもある時
        ValidLine = False
        For Each jj As CCol In oCol
            If IsNothing(jj.oCtl) Then Continue For
            If Str.IsSP(jj.oCtl.sBufferValue) Then Continue For
            ValidLine = True
            Exit For
        Next
        Call OnValidLine(ValidLine)
    End Function
    Public Sub setColumnUpdateable(ByVal SQL As Str)
        ' The attribute is reset on every column even when the query is rejected below.
        For Each jj As CCol In oCol
            jj.eDBAttribute = CCol.enum_DBAttribute.NoAttribute
        Next
        SQL.UCase()
        Dim FromPos As Integer
        FromPos = SQL.InStr("FROM")
        If FromPos = 0 Then Exit Sub
        Dim from As Str
        from = SQL.Mid(FromPos + Str.Len("FROM"), -1)
        ' Cutting the FROM text at HAVING, GROUP and WHERE leaves only the table list to test for
        ' more than one table.
        Dim GroupPos As Integer = from.InStr("HAVING")
        If GroupPos > 0 Then
            from.Left(GroupPos - 1)
        End If
        GroupPos = from.InStr("GROUP")
        If GroupPos > 0 Then
            from.Left(GroupPos - 1)
        End If
        Dim WherePos As Integer = from.InStr("WHERE")
        If WherePos > 0 Then
            from.Left(WherePos - 1)
        End If
        ' A JOIN or a comma means several tables, so no column is marked updateable.
        If from.InStr("JOIN") > 0 Then Exit Sub
        If from.InStr(",") > 0 Then Exit Sub

        ' SQL now keeps only the select list, prefixed with a comma so that the first item is
        ' delimited like the others.
        SQL.Left(FromPos - 1)
        Dim SelectPos As Integer = SQL.InStr("SELECT")
        If SelectPos > 0 Then
            SQL = "," & SQL.Mid(SelectPos + Str.Len("SELECT"), -1)
        End If
        ' A column counts only if its name stands alone between commas: in ", A, B AS X " column A
        ' trims to "A" and is marked, while column X trims to "B AS X" and is not.
        For Each jj As CCol In oCol
            If Str.IsSP(jj.sDBColName) Then Continue For
            Dim pos As Integer = SQL.InStr(jj.sDBColName)
            If pos = 0 Then Continue For
            Dim work As Str = SQL.Left(pos + Str.Len(jj.sDBColName) - 1)
            pos = work.InStrRev(",")
            If pos = 0 Then Continue For
            work = work.Mid(pos + 1, -1)
            work.Trim()
            If work = jj.sDBColName Then
                jj.eDBUpdateable = CCol.enum_DBUpdateable.Yes
            End If
        Next
    End Sub
    Public Sub AddCol(ByVal ID As Integer, _
                        Optional ByVal oCtl As System.Windows.Forms.Control = Nothing, _
                        Optional ByVal DBColName As String = "", _
                        Optional ByVal weDBAttribute As CCol.enum_DBAttribute = CCol.enum_DBAttribute.DBUpdateable _
                    )
        ' The DB type follows the control: date or EDate entry gives Date_enum, numeric entry
        ' gives Number, and anything else stays Str.
        Dim wtype As IDB.enum_DBColType = IDB.enum_DBColType.Str
        If TypeOf oCtl Is IBaseCtl_KeypressCtrl Then
            With CType(oCtl, IBaseCtl_KeypressCtrl)
                If .eType = enum_CBaseCtl_StrType.Date_enum Or .eType = enum_CBaseCtl_StrType.EDate Then
                    wtype = IDB.enum_DBColType.Date_enum
                ElseIf .eType = enum_CBaseCtl_StrType.Num Then
                    wtype = IDB.enum_DBColType.Number
                End If
            End With
        End If
        ' oColData(ID) must already hold an entry, which needs oColEnum set first.
        Dim col As New CCol(wtype, oColData(ID), ID, oCtl, DBColName, weDBAttribute)
        oCol.Add(ID, col)
        ' The first control added fixes the form that Check later uses.
        If IsNothing(oFrm) And Not IsNothing(oCtl) Then
            oFrm = oCtl.FindForm
        End If
    End Sub

    ''' <summary>
    ''' Registers a database column with no control; its value lives only in the buffer and in row
    ''' 0.
    ''' </summary>
    Public Sub AddCol(ByVal ID As Integer, ByVal DBColName As String)
        AddCol(ID, Nothing, DBColName, CCol.enum_DBAttribute.DBUpdateable)
    End Sub
    Public Sub WriteBuff()
        For Each col As CCol In oCol
            ' Each control's current text is pulled into its buffer first, then mirrored into row
            ' 0 when a table is loaded.
            col.setBufferFromCtl()
            If Not Str.IsSP(col.sDBColName) AndAlso Not IsNothing(Me.oDt) Then
                Me.oDt(col.sDBColName, 0) = col.sVal
            End If
        Next
    End Sub
    Protected p_bEnabled As Boolean
    Public Property Enabled() As Boolean
        Get
            Return p_bEnabled
        End Get
        Set(ByVal value As Boolean)
            p_bEnabled = value
            ' Lockable controls get the inverse flag, so disabling also locks them.
            For Each jj As CCol In oCol
                If IsNothing(jj.oCtl) Then Continue For
                jj.oCtl.Enabled = value
                If TypeOf jj.oCtl Is IBaseCtl_Lock Then
                    CType(jj.oCtl, IBaseCtl_Lock).Lock = Not value
                End If
            Next
        End Set
    End Property
    'データの消去
    Public Sub Clear()
        For Each col As CCol In oCol
            col.Clear()
        Next
        ' In NoUpdate mode there is no table to refill, so no new row is made.
        If eUpdateMode <> enum_UpdateMode.NoUpdate Then
            MakeNewRow()
        End If
    End Sub
    'コントロールのチェック実行
    Public Function Check() As Boolean
        ' Without a form, Check reports the error and returns False.
        If IsNothing(oFrm) Then
            CMsg.Errors("CIFormでコントロールが指定されていないのにCheckがコールされました")
            Exit Function
        End If
        ' Forcing focus away from the current control raises its Leave check; DoEvents lets those
        ' handlers run before the flag is reset and the error state is read.
        oFrm.oESkip.bForceCheckFlg = True
        oFrm.oCheckCtl.Focus()   'Leaveﾆﾁｪｯｸのﾄﾘｶﾞ付与
        Application.DoEvents()
        oFrm.oESkip.bForceCheckFlg = False
        If oFrm.oESkip.IsError() Then Exit Function
        Return True
    End Function

    'Sql実行
    Public Overridable Sub Read(ByVal wsSql As String)
        ' Clear runs first so that buffers of columns with no DB column name end up empty even if
        ' the query returns no rows.
        Call Clear()
        oDt = New CDatatable
        Dim oDA As System.Data.Common.DbDataAdapter = CApp.DB.getDataAdapter(wsSql)
        ' AddWithKey loads key and length information, which the MaxLength loop and the FullAuto
        ' key marking below rely on.
        oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey
        oDA.Fill(oDt)
        'maxlengthのセット
        For Each col As CCol In oCol
            If Str.IsSP(col.sDBColName) Then Continue For
            Dim wi As Integer = oDt.Columns(col.sDBColName).MaxLength
            If wi > 0 Then
                ' Only keypress controls take a length; a MaxLength of 0 or less leaves them as
                ' they are.
                If Not TypeOf col.oCtl Is IBaseCtl_KeypressCtrl Then Continue For
                CType(col.oCtl, IBaseCtl_KeypressCtrl).iMaxLength = wi
            End If
        Next
        If eUpdateMode = enum_UpdateMode.FullAuto Then
            For Each col As CCol In oCol
                If Not Str.IsSP(col.sDBColName) Then
                    col.eDBUpdateable = CCol.enum_DBUpdateable.Yes
                Else
                    col.eDBUpdateable = CCol.enum_DBUpdateable.No
                End If
            Next
        End If
        ' The key is kept in oPK and removed from the table, so the table itself no longer
        ' enforces key uniqueness; every key column is expected to be bound to a CCol.
        If eUpdateMode = enum_UpdateMode.FullAuto And Not IsNothing(oDt.PrimaryKey) Then
            'フルオート更新でプライマリーキーがある場合
            oPK = oDt.PrimaryKey
            oDt.PrimaryKey = Nothing
            Dim d As New CDic(Of String, CCol)
            For Each col As CCol In oCol
                If Not Str.IsSP(col.sDBColName) Then d.Add(col.sDBColName, col)
            Next
            For Each pk As DataColumn In oPK
                d(pk.ColumnName).eDBPrimarykey = CCol.enum_DBPrimarykey.Yes
            Next
        End If
        ' Here keys come from columns the caller flagged as primary key, not from the schema.
        If eUpdateMode = enum_UpdateMode.SingleTable Then
            'シングルテーブルの時はプライマリーキーをロードされたデータから取得
            oDt.PrimaryKey = Nothing
            ReDim oPK(0)
            Dim Ix As Integer = 0
            For Each jj As CCol In oCol
                If jj.eDBPrimarykey = CCol.enum_DBPrimarykey.Yes Then
                    ReDim Preserve oPK(Ix)
                    oPK(Ix) = oDt.Columns(jj.sDBColName)
                    Ix += 1
                End If
            Next
        End If
        ' sSql is kept because both update routines build their adapter from it.
        setDataTable(oDt)
        sSql = wsSql
        If eUpdateMode = enum_UpdateMode.NoUpdate Then
            oDt = Nothing
            sSql = Nothing
        End If
    End Sub

    'データの書き込み処理
    Public Overridable Function Update() As Boolean
        ' Manual and NoUpdate match no case, so Update returns False without writing.
        Select Case eUpdateMode
            Case enum_UpdateMode.FullAuto
                Return UpdateFullAuto()
            Case enum_UpdateMode.SingleTable
                Return UpdateSingleTable()
        End Select
    End Function

    ''' <summary>
    ''' An empty result leaves the buffers as Clear left them; otherwise row 0 fills each bound
    ''' buffer and the others are set to empty.
    ''' </summary>
    Public Overridable Sub setDataTable(ByVal oTB As DataTable)
        If oDt.Rows.Count = 0 Then
            Exit Sub
        End If
        For Each col As CCol In oCol
            If Not Str.IsSP(col.sDBColName) Then
                col.sBufferVal = oDt.Rows(0)(col.sDBColName).ToString
            Else
                col.sBufferVal = String.Empty
            End If
        Next
    End Sub

    ''' <summary>
    ''' The command builder derives the insert, update and delete commands from sSql for the
    ''' adapter, so the query must let it work out the table and key.
    ''' </summary>
    Public Overridable Function UpdateFullAuto() As Boolean
        If IsNothing(oDt) Then
            Exit Function
        End If
        Dim oDA As System.Data.Common.DbDataAdapter = CApp.DB.getDataAdapter(sSql)
        Dim oCB As System.Data.Common.DbCommandBuilder = CApp.DB.getSqlCommandBuilder(oDA)
        oDA.Update(oDt)
        Return True
    End Function

    '異なるテーブルに挿入する標準ルーチン
    'Delete:where AとライタブルのOriginalの内容
    'Update:Set:ライタブルのCurrent where AとライタブルのOriginalの内容
    'insert：Key以外のOriginalの内容
    '排他チェックせず強制書き込み
    Public Overridable Function UpdateSingleTable() As Boolean
        ' The table check comes first, so with nothing loaded the method returns False without an
        ' error message.
        If IsNothing(oDt) Then Exit Function
        If Str.IsSP(sUpdateTableName) Then
            CMsg.Errors("更新モードでシングルテーブルが指定されていますが、更新テーブルが設定されていません。" & _
                    "sUpdateTableNameを設定してください。")
            Exit Function
        ElseIf eUpdateMode <> enum_UpdateMode.SingleTable Then
            CMsg.Errors("更新モードでシングルテーブルが指定されていないのにシングルテーブル更新がコールされました。")
            Exit Function
        End If
        Dim oDA As System.Data.Common.DbDataAdapter = CApp.DB.getDataAdapter(sSql)

        Dim oSql As New CSql

        'Del
        Dim oCmd As System.Data.Common.DbCommand = CApp.DB.getSqlCommand("")

        oSql.Clear()
        oSql.Add("DELETE FROM " & sUpdateTableName)

        'where
        Dim oWh As New CSql
        oWh.Add("WHERE 1 = 1")
        ' Only flagged key columns go into the WHERE; with none, the condition is just 1 = 1.
        For Each col As CCol In oCol
            If col.eDBPrimarykey <> CCol.enum_DBPrimarykey.Yes Then Continue For
            ' Key values are named @W_..., apart from the values an UPDATE sets.
            oWh.Add("AND " & col.sDBColName & " = @W_" & col.sName)

            Dim oPrm As System.Data.Common.DbParameter = CApp.DB.getSqlParameter
            oPrm.ParameterName = "@W_" & col.sName
            oPrm.SourceColumn = col.sDBColName
            oPrm.SourceVersion = DataRowVersion.Original
            oCmd.Parameters.Add(oPrm)
        Next
        oSql.Add(oWh)
        ' Only the text before the last line break is kept as the DELETE statement.
        Dim ix As Integer = oSql.InStrRev(vbCrLf, -1)
        oSql.Left(ix - 1)
        oCmd.CommandText = oSql
        oDA.DeleteCommand = oCmd

        'Update
        oCmd = CApp.DB.getSqlCommand("")
        ' Each updateable column is set from its current value, since these parameters keep the
        ' default source version.
        oSql.InitIns(sUpdateTableName, CSql.enum_InsMode.UPDATE, "")
        For Each col As CCol In oCol
            If col.eDBUpdateable <> CCol.enum_DBUpdateable.Yes Then Continue For
            oSql.AddInsCol(col.sDBColName, "@" & col.sName)

            Dim oPrm As System.Data.Common.DbParameter = CApp.DB.getSqlParameter
            oPrm.SourceColumn = col.sDBColName
            oPrm.ParameterName = "@" & col.sName
            oCmd.Parameters.Add(oPrm)
        Next
        ' The UPDATE reuses the DELETE's key conditions, with their values as loaded; only columns
        ' marked updateable are set.
        For Each oKey As System.Data.Common.DbParameter In oDA.DeleteCommand.Parameters
            Dim oPrm As System.Data.Common.DbParameter = CApp.DB.getSqlParameter
            oPrm.ParameterName = oKey.ParameterName : oPrm.SourceColumn = oKey.SourceColumn : oPrm.SourceVersion = oKey.SourceVersion
            oCmd.Parameters.Add(oPrm)
        Next
        ' The UPDATE text is the SET part followed by the same WHERE built for the DELETE.
        oCmd.CommandText = oSql.getSql & vbCrLf & oWh.Val
        oDA.UpdateCommand = oCmd

        'insert
        oCmd = CApp.DB.getSqlCommand("")
        oSql.Clear()
        oSql.InitIns(sUpdateTableName, CSql.enum_InsMode.INSERT, "")
        ' Only columns marked updateable are inserted, so a key column appears in the INSERT only
        ' if it is also marked updateable.
        For Each col As CCol In oCol
            If col.eDBUpdateable <> CCol.enum_DBUpdateable.Yes Then Continue For
            oSql.AddInsCol(col.sDBColName, "@" & col.sName)

            Dim oPrm As System.Data.Common.DbParameter = CApp.DB.getSqlParameter
            oPrm.SourceColumn = col.sDBColName
            oPrm.ParameterName = "@" & col.sName
            oCmd.Parameters.Add(oPrm)
        Next
        oCmd.CommandText = oSql.getSql
        oDA.InsertCommand = oCmd


        ' The adapter chooses per row state: the new row from Clear runs the INSERT, an edited
        ' loaded row the UPDATE, and a row marked by Delete the DELETE.
        oDA.Update(oDt)
        Return True

    End Function

    Public Sub Init(ByVal wsSql As String)
        Call Read(wsSql)
    End Sub

#Region "追加データの為のDtへの行投入"
    ''' <summary>
    ''' Leaves the table with exactly one new row, which the adapter treats as an insert.
    ''' </summary>
    Private Sub MakeNewRow()
        If IsNothing(oDt) Then Exit Sub
        oDt.Rows.Clear()
        ' Committing after clearing leaves no pending changes, so only the row added below will be
        ' written.
        oDt.AcceptChanges()
        Dim oRow As DataRow = oDt.NewRow
        For Each col As CCol In oCol
            col.sVal = ""
            If Not Str.IsSP(col.sDBColName) And _
                col.eDBPrimarykey = CCol.enum_DBPrimarykey.Yes _
            Then
                ' Key columns start as empty strings while the other columns keep the row's
                ' defaults.
                oRow(col.sDBColName) = ""
            End If
        Next
        oDt.Rows.Add(oRow)
    End Sub
#End Region
    Function Delete() As Boolean
        ' Only marks row 0 as deleted; the database row is removed by the next Update.
        oDt.Rows(0).Delete()
    End Function
End Class
