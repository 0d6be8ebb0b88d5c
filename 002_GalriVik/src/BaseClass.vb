' Holds shared helpers: a temporary-file store for string maps, and a settings table filled from
' an XML file and from a database table. It also has a date-keyed sequence number generator, a SQL
' text builder, a SELECT statement splitter that also reads column metadata, and a tracker of
' pending asynchronous results. The settings, sequence and parser code reach the database through
' CApp.DB and build their statements with CSql. CSql extends Str, so a built statement is itself
' the text passed to Execute or GetRecord. Sequence numbers are issued under a lock on the
' database object in use.
Option Explicit On


''' <summary>
''' Round-trips a SortedList of strings through a file in the temporary directory. Save writes it
''' with DataContractSerializer, and Load reads it back and then deletes the file, so each saved
''' file can be loaded once.
''' </summary>
Public Class CParaFile
    Private p_sFileName As String
    Public Property sFileName As String
        Get
            Return p_sFileName
        End Get
        Set(value As String)
            p_sFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Takes a fresh name from CApp.getTmpFile.
    ''' </summary>
    Public Sub New()
        sFileName = CApp.getTmpFile()
    End Sub
    ''' <summary>
    ''' Places the given bare name under the temporary directory, so two instances built with the
    ''' same name point at the same file.
    ''' </summary>
    Public Sub New(wFileName As String)
        sFileName = CApp.GetTmpDir() + "\" + wFileName

    End Sub
    ''' <summary>
    ''' Serializes the whole list to sFileName, replacing any existing file (FileMode.Create).
    ''' Returns False without writing when the name is blank. Returns False after reporting through
    ''' CMsg.Errors when serialization or file access throws.
    ''' </summary>
    Function Save(ByVal oCol As SortedList(Of String, String)) As Boolean
        If Str.IsSP(sFileName) Then
            Return False
        End If

        Try
            ' The serializer is built from the runtime type of oCol, so oCol must be an instance,
            ' and Load must be given a list of the same type to read it back.
            Dim xs As New System.Runtime.Serialization.DataContractSerializer(oCol.GetType)
            Dim fs As New System.IO.FileStream(sFileName, System.IO.FileMode.Create)

            'シリアル化して書き込む
            xs.WriteObject(fs, oCol)

            fs.Close()
        Catch ex As Exception
            Call CMsg.Errors(ex)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Replaces oCol (passed ByRef) with the list read from sFileName. The incoming oCol only
    ''' supplies the type for the serializer, so it must be an instance, even an empty one. Returns
    ''' False when the name is blank or when opening or reading throws.
    ''' </summary>
    Function Load(ByRef oCol As SortedList(Of String, String)) As Boolean
        If Str.IsSP(sFileName) Then
            Return False
        End If

        Try
            Dim xs As New System.Runtime.Serialization.DataContractSerializer(oCol.GetType)
            Dim fs As New System.IO.FileStream(sFileName, _
                System.IO.FileMode.Open)

            'シリアル化されたオブジェクトを読み込んで、逆シリアル化する
            oCol = xs.ReadObject(fs)

            fs.Close()
            ' The file is removed only after a successful read, so a second Load on the same name
            ' fails to open it and reports an error.
            Kill(p_sFileName)

            Return True
        Catch ex As Exception
            Call CMsg.Errors(ex)
            Return False
        End Try
    End Function
End Class
''' <summary>
''' Keeps string settings by key. load fills them from an XML file and LoadDB from プロパティマスタ. In
''' both, a key read later replaces the earlier value, so the last source loaded wins.
''' </summary>
Public Class CProperty

    ''' <summary>
    ''' Default settings file name, joined to the executable's folder when no file is given and the
    ''' system is not the web server.
    ''' </summary>
    Const pC_sConfigFile As String = "sys.config"

    Public Property oProperty() As CDic(Of String, String)
        Get
            Return p_oProperty
        End Get
        Set(value As CDic(Of String, String))
            p_oProperty = value
        End Set
    End Property
    Protected p_oProperty As New CDic(Of String, String)

    ''' <summary>
    ''' Reading a missing key gives an empty string instead of a lookup failure. Writing adds the
    ''' key when absent and overwrites it otherwise, so callers need not check for the key first.
    ''' </summary>
    Default Public Property Item(wsKey As String) As String
        Get
            If oProperty.oDic.ContainsKey(wsKey) = False Then
                Return ""
            End If
            Return oProperty(wsKey)
        End Get
        Set(ByVal value As String)
            If oProperty.oDic.ContainsKey(wsKey) = False Then
                oProperty.Add(wsKey, value)
            Else
                oProperty(wsKey) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads settings from an XML file. Each entry gives the key from its name attribute and the
    ''' value from the text of its first child's first child. When an encrypted attribute equals YES
    ''' in any letter case, the value goes through CEncry.Decode before it is stored.
    ''' </summary>
    Public Sub load(Optional wsXMLFile As String = "")
        Dim oDoc As New System.Xml.XmlDocument
        Dim oCN As System.Xml.XmlNode
        Dim sKey As String = ""
        Dim sVal As String = ""
        Dim f As System.IO.FileInfo
        Dim sFile As New Str(wsXMLFile)
        ' With no file given, the web server takes the path from the configfile app setting, and
        ' every other system uses sys.config beside the executable.
        If Str.IsSP(sFile) Then
            If CApp.eSystemID = CApp.enum_SystemID.WebServer Then
                sFile = System.Configuration.ConfigurationManager.AppSettings("configfile")


            Else
                sFile = CApp.ExePath() + "\" + pC_sConfigFile
            End If

        End If
        ' A path with neither a drive letter nor a root is taken relative to the executable's
        ' folder, so conf\a.config becomes ExePath\conf\a.config.
        If sFile.Regexp("[A-Za-z]\:") = False And Not IO.Path.IsPathRooted(sFile) Then
            sFile = CApp.ExePath() + "\" & sFile
        End If
        f = New System.IO.FileInfo(sFile)

        ' A missing file is reported and returns early, leaving the settings already held
        ' unchanged.
        If f.Exists = False Then
            Call CMsg.Errors(sFile & "が存在しません。")
            Exit Sub
        End If
        oDoc.Load(sFile)

        ' Only the first child of the document root is read. Each of its child nodes needs a name
        ' attribute and a text node two levels down, or the lookups below throw.
        For Each oCN In oDoc.DocumentElement.FirstChild.ChildNodes
            sKey = oCN.Attributes("name").Value
            sVal = oCN.FirstChild.FirstChild.Value
            If IsNothing(oCN.Attributes("encrypted")) = False Then
                If UCase(oCN.Attributes("encrypted").Value) = "YES" Then
                    sVal = CEncry.Decode(sVal)
                End If
            End If
            ' Removing before adding lets a later entry with the same key replace the earlier one,
            ' so the last entry for a key wins.
            If oProperty.oDic.ContainsKey(sKey) = True Then
                oProperty.RemovebyKey(sKey)
            End If
            oProperty.Add(sKey, sVal)
        Next
    End Sub
    ''' <summary>
    ''' Loads settings from プロパティマスタ in three passes, from widest to narrowest scope: all systems
    ''' and all executables, then the current system with all executables, then the current system
    ''' with this executable. Each pass overwrites matching keys, so the most specific row wins. For
    ''' example, a key with 10 under ALL/ALL and 20 under the current system and ALL ends at 20.
    ''' </summary>
    Public Sub LoadDB()
        Dim oSql As CSql
        Dim rs As Boolean
        Dim sKey As String, sVal As String

        oSql = New CSql

        oSql.Add("SELECT プロパティ名,値 FROM プロパティマスタ")
        oSql.Add("WHERE システムID='ALL'")
        oSql.Add("  AND EXE名='ALL'")
        ' Opening the cursor and fetching the first row are joined with AndAlso, so a failed open
        ' skips the fetch and an empty result skips the loop.
        rs = CApp.DB.OpenCur(oSql, "CPROPERTY") AndAlso CApp.DB.Fetch("CPROPERTY")
        Do While rs = True
            sKey = CApp.Cols("プロパティ名")
            sVal = CApp.Cols("値")
            If oProperty.oDic.ContainsKey(sKey) = True Then
                oProperty.RemovebyKey(sKey)
            End If
            oProperty.Add(sKey, sVal)

            rs = CApp.DB.Fetch("CPROPERTY")
        Loop
        CApp.DB.CloseCur("CPROPERTY")
        oSql.Clear()
        oSql.Add("SELECT プロパティ名,値 FROM プロパティマスタ")
        ' The system ID is the enum member name of CApp.eSystemID, upper-cased, so a member named
        ' WebServer is matched as WEBSERVER.
        oSql.Add("WHERE システムID=" & Str.setDBStr(UCase(CEnum.getMemberName(CApp.eSystemID.GetType(), CApp.eSystemID))))
        oSql.Add("  AND EXE名='ALL'")
        rs = CApp.DB.OpenCur(oSql, "CPROPERTY") AndAlso CApp.DB.Fetch("CPROPERTY")
        Do While rs = True
            sKey = CApp.Cols("プロパティ名")
            sVal = CApp.Cols("値")
            If oProperty.oDic.ContainsKey(sKey) = True Then
                oProperty.RemovebyKey(sKey)
            End If
            oProperty.Add(sKey, sVal)

            rs = CApp.DB.Fetch("CPROPERTY")
        Loop
        CApp.DB.CloseCur("CPROPERTY")

        oSql.Clear()
        oSql.Add("SELECT プロパティ名,値 FROM プロパティマスタ")
        oSql.Add("WHERE システムID = " & Str.setDBStr(UCase(CEnum.getMemberName(CApp.eSystemID.GetType(), CApp.eSystemID))))
        oSql.Add("  AND EXE名 = " & Str.setDBStr(CApp.ExeName()))
        rs = CApp.DB.OpenCur(oSql, "CPROPERTY") AndAlso CApp.DB.Fetch("CPROPERTY")
        Do While rs = True
            sKey = CApp.Cols("プロパティ名")
            sVal = CApp.Cols("値")
            If oProperty.oDic.ContainsKey(sKey) = True Then
                oProperty.RemovebyKey(sKey)
            End If
            oProperty.Add(sKey, sVal)

            rs = CApp.DB.Fetch("CPROPERTY")
        Loop
        CApp.DB.CloseCur("CPROPERTY")

    End Sub
End Class

''' <summary>
''' Issues formatted sequence numbers from 連番管理マスタ, keeping one counter row per sequence type and
''' date beside a definition row per type.
''' </summary>
Public Class CSeq
    ''' <summary>
    ''' Date value that marks a type's definition row, which holds its digit count, limits and
    ''' format rather than a counter.
    ''' </summary>
    Const pC_sYMD_DefineRecord As String = "00000000"
    Const pC_iDefaultSeqKetasu As Integer = 5
    ''' <summary>
    ''' Returns the next number for a type on a date, formatted, or an empty string on any failure.
    ''' When the date is blank, today's date is taken from the database. The steps are: read the
    ''' definition row, fill defaults, open a transaction if needed, then either increment that
    ''' date's counter row or insert one at the minimum, commit, and format. Without a database
    ''' argument CApp.DB is used, and the lock on that object keeps callers in this process that
    ''' share it from running these steps at the same time.
    ''' </summary>
    Public Shared Function GetSeq(ByVal wsSeqSyubetu As String, _
                                  Optional ByVal wsYMD As String = "", _
                                  Optional ByVal woDB As IDB = Nothing) As String

        Dim oStrY As Str = New Str(wsYMD)
        Dim bStartedTS As Boolean
        Dim sSql As CSql
        Dim dketasu As Double
        Dim dSaidai As Double
        Dim dSaisyo As Double
        Dim dSeq As Double
        Dim sFmt As String
        Dim rs As Boolean
        Dim sSeq As String
        Dim oSql As CSql


        If IsNothing(woDB) = True Then
            woDB = CApp.DB
        End If

        SyncLock woDB
            sSql = New CSql

            bStartedTS = False

            '--------------------------------------------------
            ' 桁数、最小連番、最大連番、フォーマットの取得
            '--------------------------------------------------
            sSql.Clear()
            sSql.Add("SELECT * FROM 連番管理マスタ WHERE 連番種別 = " & Str.setDBStr(wsSeqSyubetu))
            sSql.Add("AND 採番年月日 = " & Str.setDBStr(pC_sYMD_DefineRecord))
            ' Without a definition row nothing is numbered; the error is shown and an empty string
            ' returned before any transaction is opened.
            If woDB.GetRecord(sSql, IDB.enum_WithSchema.No) = False Then
                Call CMsg.Errors("連番管理マスタに連番種別の定義（採番年月日=空白)のレコードが存在しません。")
                GetSeq = ""
                Exit Function
            End If

            dketasu = woDB("桁数").Num
            dSaisyo = woDB("最小値").Num
            dSaidai = woDB("最大値").Num
            sFmt = woDB("フォーマット")

            ' Blank settings fall back to 5 digits and a minimum of 1. The maximum becomes all
            ' nines of that width, so 5 digits gives 99999, and the format becomes the number
            ' alone, zero-padded to that width.
            If Double.IsNaN(dketasu) = True Then
                dketasu = pC_iDefaultSeqKetasu
            End If
            If Double.IsNaN(dSaisyo) = True Then
                dSaisyo = 1
            End If
            If Double.IsNaN(dSaidai) = True Then
                dSaidai = Double.Parse(New String("9"c, CInt(dketasu)))
            End If
            If Str.IsSP(sFmt) Then
                sFmt = "[SEQ]"
            End If

            ' The date comes from the database as YYYYMMDD, so the counter row follows the
            ' server's day.
            If Str.IsSP(wsYMD) Then
                oStrY = New Str(woDB.getSysDate("YYYYMMDD"))
            End If

            ' A transaction is opened here only if none is active. When the caller already
            ' holds one, the caller owns commit and rollback. A failure below sets bHasErrors
            ' only while its message is shown, as the DB classes do, and returns "".
            If woDB.GetTransactionStatus = IDB.enum_TransactionStatus.No Then
                woDB.BeginTS()
                bStartedTS = True
            End If

            sSql.Clear()
            sSql.Add("SELECT 連番,最小値,最大値 FROM 連番管理マスタ")
            sSql.Add("WHERE 連番種別 = " & Str.setDBStr(wsSeqSyubetu))
            sSql.Add("AND 採番年月日 = " & oStrY.setDBStr)
            rs = woDB.GetRecord(sSql, IDB.enum_WithSchema.No)

            If rs = True Then
                ' Wraps past the maximum: with maximum 99999 and minimum 1, a stored 99999 gives
                ' 100000, which is over the limit, so 1 is issued and stored.
                dSeq = woDB("連番").lNum + 1

                ' 現在の連番が最大値を越えている場合は初期値にする
                If dSeq > dSaidai Then
                    dSeq = dSaisyo
                End If

                sSql.Clear()
                sSql.Add("UPDATE 連番管理マスタ SET 連番 = " + Num.setDBNum(dSeq))
                sSql.Add("WHERE 連番種別 = " & Str.setDBStr(wsSeqSyubetu))
                sSql.Add("AND 採番年月日 = " & oStrY.setDBStr)
                rs = woDB.Execute(sSql)

                If rs = False Then
                    If bStartedTS = True Then
                        woDB.RollBackTS()
                    End If

                    woDB.bHasErrors = True
                    Call CMsg.Errors("連番の更新に失敗しました。[" + wsSeqSyubetu + "]")
                    woDB.bHasErrors = False
                    GetSeq = ""
                    Exit Function
                End If
            Else

                ' No row means either a lookup error, flagged through bHasErrors by the database
                ' layer, or the first request for that date. The first request inserts a counter
                ' row starting at the minimum.
                If woDB.bHasErrors = True Then

                    If bStartedTS = True Then
                        woDB.RollBackTS()
                    End If

                    woDB.bHasErrors = True
                    Call CMsg.Errors("連番取得に失敗しました。[" + wsSeqSyubetu + "]")
                    woDB.bHasErrors = False
                    GetSeq = ""
                    Exit Function
                Else
                    oSql = New CSql
                    ' The new row holds only the counter, date and type; limits and format stay on
                    ' the definition row.
                    oSql.InitIns("連番管理マスタ", CSql.enum_InsMode.INSERT)
                    oSql.AddIns("連番", CType(dSaisyo, Num))
                    oSql.AddIns("採番年月日", CStr(oStrY))
                    oSql.AddIns("連番種別", wsSeqSyubetu)
                    rs = woDB.Execute(oSql.getSql)
                    If rs = False Then

                        If bStartedTS = True Then
                            woDB.RollBackTS()
                        End If

                        woDB.bHasErrors = True
                        Call CMsg.Errors("連番の追加に失敗しました。[" + wsSeqSyubetu + "]")
                        woDB.bHasErrors = False
                        GetSeq = ""
                        Exit Function
                    End If
                    ' The first number of a new date is the minimum itself, so with 5 digits and
                    ' minimum 1 the result is 00001.
                    dSeq = dSaisyo
                End If
            End If

            If bStartedTS = True Then
                woDB.CommitTS()
            End If
            ' [TYPE] and [YMD] take the sequence type and the date, [YM] its year and month. [SEQ]
            ' is zero-padded to the digit count, so with 5 digits 42 becomes "00042".
            sSeq = sFmt
            sSeq = sSeq.Replace("[TYPE]", wsSeqSyubetu)
            sSeq = sSeq.Replace("[YMD]", oStrY)
            sSeq = sSeq.Replace("[YM]", oStrY.Left(6))
            sSeq = sSeq.Replace("[SEQ]", Num.Fmt(dSeq, New String("0"c, CInt(dketasu))))

            Return sSeq
        End SyncLock

    End Function

End Class

''' <summary>
''' Builds SQL text as a Str. Add appends lines of a hand-written statement. InitIns with AddIns or
''' AddInsCol collects column/value pairs, which getSql turns into an INSERT, UPDATE or INSERT ...
''' SELECT and also stores as the object's text. A separate pattern/replacement map feeds ExecFile.
''' </summary>
Public Class CSql

    Inherits Str

    ''' <summary>
    ''' Keys are column names, so each column can be added once per statement; Dictionary.Add raises
    ''' on a repeated name.
    ''' </summary>
    Protected Property oList As Dictionary(Of String, String) '　カラム名とパラメータ用変数名または値のセット
    Protected Property sTable As String             '　テーブル名
    Protected Property eInsMode As enum_InsMode
    Protected Property sSelectTbl As String '  SELECT元テーブル
    ''' <summary>
    ''' Resets the text, the column pairs and the file parameters; the table, mode and source table
    ''' set by InitIns are kept.
    ''' </summary>
    Public Overloads Sub Clear()
        Val = ""
        oList.Clear()
        If IsNothing(oExecFileParameter) = False Then
            oExecFileParameter.Clear()
        End If
    End Sub
    Public Sub InitIns(ByVal wsTbl As String,
                       ByVal weInsMode As enum_InsMode,
                       Optional ByVal wsSelectTbl As String = "")
        sTable = wsTbl
        eInsMode = weInsMode
        sSelectTbl = wsSelectTbl
    End Sub
    ''' <summary>
    ''' Appends through AddwithCr and returns the same object, so calls can be chained.
    ''' </summary>
    Public Overrides Function Add(ByVal wS As Str) As Str
        Call MyBase.AddwithCr(wS)
        Return Me
    End Function
    Public Sub AddIns(ByVal wiCol As String, ByVal wiVal As String)
        ' The value is formatted by Str.setDBStr before it is stored, the same formatting the
        ' other statements here use for their literals.
        oList.Add(wiCol, Str.setDBStr(wiVal))
    End Sub
    '----------------
    ' Num.setDBNum()
    '----------------
    Public Sub AddIns(ByVal wiCol As String, ByVal wiVal As Num)
        oList.Add(wiCol, wiVal.setDBNum)
    End Sub
    '----------------
    ' AddInsCol(ByVal wiSrcCol As String,ByVal wiDstCol as string)
    '----------------
    Public Sub AddInsCol(ByVal wiSrcCol As String, ByVal wiDstCol As String)
        ' Stores the second argument unformatted as the column's expression. In INSERTINTOSELECT
        ' mode it becomes the SELECT list item, for example AddInsCol("code", "T.code").
        oList.Add(wiSrcCol, wiDstCol)
    End Sub
    ''' <summary>
    ''' Joins the collected pairs into one statement according to eInsMode, sets Val to it and
    ''' returns it. Each pair is added with a leading comma and a line break. The leading comma and
    ''' the final line break are then cut, so columns A and B become A, a line break, then ,A's
    ''' follower ,B.
    ''' </summary>
    Public Function getSql() As Str
        getSql = New Str
        If eInsMode = enum_InsMode.INSERT Then
            Dim cl As Str = New Str
            Dim v As Str = New Str
            getSql.Add(New Str("INSERT INTO " + sTable + " ("))

            For Each kvp In oList
                cl.AddwithCr("," + kvp.Key)
                v.AddwithCr("," + kvp.Value)
            Next
            cl = cl.Mid(2, -1)
            Dim i As Integer = cl.InStrRev(vbCrLf)
            cl = cl.Left(i - 1)

            v = v.Mid(2, -1)
            i = v.InStrRev(vbCrLf)
            v = v.Left(i - 1)
            getSql.AddwithCr(cl)
            getSql.AddwithCr(New Str(")VALUES("))
            getSql.AddwithCr(v)
            getSql.AddwithCr(New Str(")"))

        ElseIf eInsMode = enum_InsMode.UPDATE Then

            getSql.AddwithCr(New Str("UPDATE " + sTable))
            getSql.AddwithCr(New Str("SET"))
            Dim v As Str = New Str
            For Each kvp In oList
                v.AddwithCr("," + kvp.Key + "=" + kvp.Value)
            Next
            v = v.Mid(2, -1)
            ' UPDATE cuts the trailing line break by length (two characters) instead of searching
            ' for it. No WHERE is produced, so one has to be appended after getSql, for example
            ' with Add.
            v = v.Left(v.Len - 2)
            getSql.AddwithCr(v)
        ElseIf eInsMode = enum_InsMode.INSERTINTOSELECT Then
            Dim cl As Str = New Str
            Dim v As Str = New Str
            getSql.AddwithCr(New Str("INSERT INTO " + sTable + " ("))

            For Each kvp In oList
                cl.AddwithCr("," + kvp.Key)
                v.AddwithCr("," + kvp.Value)
            Next
            cl = cl.Mid(2, -1)
            Dim i As Integer = cl.InStrRev(vbCrLf)
            cl = cl.Left(i - 1)

            v = v.Mid(2, -1)
            i = v.InStrRev(vbCrLf)
            v = v.Left(i - 1)
            getSql.AddwithCr(cl)
            getSql.AddwithCr(New Str(")"))
            getSql.AddwithCr("SELECT")
            getSql.AddwithCr(v)
            ' Without a source table the SELECT has no FROM, so only expressions that need no
            ' table can be used.
            If Str.IsSP(sSelectTbl) = False Then
                getSql.AddwithCr("FROM " + sSelectTbl)
            End If

        End If
        ' Val takes the built text, so the CSql itself can also be passed as the statement.
        Val = getSql.Val
    End Function
    Enum enum_InsMode
        INSERT = 0
        UPDATE = 1
        INSERTINTOSELECT = 2
    End Enum

    ''' <summary>
    ''' Lets a CSql be passed where a String is expected, giving its current text.
    ''' </summary>
    Public Shared Widening Operator CType(wi_oStr As CSql) As String
        Return wi_oStr.Val
    End Operator
    Sub New()
        MyBase.New()
        oList = New Dictionary(Of String, String)
    End Sub
    Sub New(wS As String)
        MyBase.New(wS)
        oList = New Dictionary(Of String, String)
    End Sub
    ''' <summary>
    ''' Equality and inequality compare statement text only; the collected pairs and the mode are
    ''' ignored.
    ''' </summary>
    Overloads Shared Operator =(sSrc As CSql, sDst As CSql) As Boolean
        If sSrc.Val = sDst.Val Then
            Return True
        End If
        Return False
    End Operator
    Overloads Shared Operator <>(sSrc As CSql, sDst As CSql) As Boolean
        If sSrc.Val = sDst.Val Then
            Return False
        End If
        Return True
    End Operator
    Overloads Shared Operator =(sSrc As CSql, sDst As String) As Boolean
        If sSrc.Val = sDst Then
            Return True
        End If
        Return False
    End Operator
    Overloads Shared Operator <>(sSrc As CSql, sDst As String) As Boolean
        If sSrc.Val = sDst Then
            Return False
        End If
        Return True
    End Operator
    Overloads Shared Operator =(sSrc As String, sDst As CSql) As Boolean
        If sSrc = sDst.Val Then
            Return True
        End If
        Return False
    End Operator
    Overloads Shared Operator <>(sSrc As String, sDst As CSql) As Boolean
        If sSrc = sDst.Val Then
            Return False
        End If
        Return True
    End Operator

#Region "ファイル実行"
    ''変換前パタン、変換後パタンのセット
    Protected Property oExecFileParameter() As Dictionary(Of String, String)
        Get
            ' Created on first read, so AddExecFileParameter and ExecFile work without setup.
            If IsNothing(p_oExecFileParameter) = True Then
                p_oExecFileParameter = New Dictionary(Of String, String)
            End If

            Return p_oExecFileParameter
        End Get
        Set(value As Dictionary(Of String, String))
            p_oExecFileParameter = value
        End Set
    End Property
    ''変換前パタン、変換後パタンのセット
    Protected p_oExecFileParameter As Dictionary(Of String, String)
    ''' <summary>
    ''' Registers literal text to replace in ExecFile, such as a placeholder and its value; a
    ''' repeated name raises.
    ''' </summary>
    Public Sub AddExecFileParameter(wsName As String, wsVal As String)
        oExecFileParameter.Add(wsName, wsVal)
    End Sub
    ''' <summary>
    ''' Reads the whole file, replaces each registered pattern as plain text (not a regular
    ''' expression), and runs the result as one statement on CApp.DB. Blank file text returns False
    ''' without touching the database.
    ''' </summary>
    Public Function ExecFile(wsFileName As String) As Boolean
        Dim sBuf As String
        Dim bOK As Boolean

        sBuf = CFile.GetTextAllLine(wsFileName)
        If Str.IsSP(sBuf) Then
            Return False
        End If
        ' Replacements run in the dictionary's order over the running result, so a value that
        ' contains another pattern can be replaced again.
        For Each kvp As KeyValuePair(Of String, String) In oExecFileParameter
            sBuf = sBuf.Replace(kvp.Key, kvp.Value)
        Next
        bOK = CApp.DB.Execute(sBuf)
        Return bOK

    End Function
#End Region
End Class

''' <summary>
''' Splits a SELECT statement into clause strings and builds one column entry per select-list item.
''' It can then ask the database for each column's type, maximum length and widest value. The
''' results are left in the public clause fields, in oCols and in bSuccess.
''' </summary>
Public Class CSqlParser

    ''' <summary>
    ''' Each clause string keeps its own keyword, so sWhere starts with WHERE and sOrderby with
    ''' ORDER.
    ''' </summary>
    Public sOrderby As New Str
    Public sHaving As New Str
    Public sGroupby As New Str
    Public sFrom As New Str
    Public sWhere As New Str
    Public sSelect As New Str
    Public bSuccess As Boolean = False
    ''' <summary>
    ''' Clauses are found from the end backwards, and each runs up to the start of the next later
    ''' clause found, or to the end of the text. In SELECT a FROM t WHERE x=1 ORDER BY a, ORDER is
    ''' at 27 and WHERE at 17, so sWhere is the 10 characters from 17, WHERE x=1 plus a space. FROM
    ''' is at 10, so sFrom is FROM t plus a space, and sSelect is the first 9 characters.
    ''' </summary>
    Public Function Parse(ByVal wsSql As String,
                          Optional ByVal weWithSchema As enum_WithSchema = enum_WithSchema.Yes) As Boolean
        ' SELECT     
        '   [ALL | DISTINCT | DISTINCTROW]  
        '   [HIGH_PRIORITY]    
        '   [STRAIGHT_JOIN]    
        ''　[SQL_SMALL_RESULT] [SQL_BIG_RESULT] [SQL_BUFFER_RESULT]    
        '   [SQL_CACHE | SQL_NO_CACHE] 
        '   [SQL_CALC_FOUND_ROWS]    
        ''select_expr [, select_expr ...]
        ''[FROM table_references
        ''    [WHERE where_condition]
        ''    [GROUP BY {col_name | expr | position}
        ''    [ASC | DESC], ... [WITH ROLLUP]]
        ''    [HAVING where_condition]
        '    [ORDER BY {col_name | expr | position}
        '      [ASC | DESC], ...]
        '    [LIMIT {[offset,] row_count | row_count OFFSET offset}]
        '    [PROCEDURE procedure_name(argument_list)]
        '    [INTO OUTFILE 'file_name' [CONTROL_CHAR]]
        '        [FIELDS      
        'select_expr [, select_expr ...]
        'main_table
        '[[INNER]  | LEFT [OUTER] | RIGHT [OUTER]] JOIN table1 ON table1_pkey = main_table_table1_fkey
        '[[INNER]  | LEFT [OUTER] | RIGHT [OUTER]] JOIN table2 ON table2_pkey = main_table_table2_fkey
        '[WHERE where_condition]
        '[HAVING where_condition]
        '[ORDER BY] 
        'WHERE aa=11
        'group by bb,cc

        Dim intorder_by As Integer
        Dim intHaving As Integer
        Dim intGroup_By As Integer
        Dim intFrom As Integer
        Dim intWhere As Integer
        Dim regex As System.Text.RegularExpressions.Regex
        Dim match As System.Text.RegularExpressions.Match
        Dim co As CSql
        Dim intStartSelect As Integer
        Dim intEndSelect As Integer
        Dim strSelect As Str
        Dim i As Integer
        Dim dt As CDatatable
        Dim c As IDBCol
        Dim oUpperSql As New Str(wsSql)
        Dim s As Str
        Dim oSqlIgnoreBracket As New Str(UCase(wsSql))
        Dim oSql As New Str(wsSql)
        ' Keywords are looked for in the upper-cased copies; every clause string is cut from the
        ' caller's text at the same positions, so quoted literals keep their case.
        oUpperSql = oUpperSql.UCase

        intorder_by = oUpperSql.InStrRev("ORDER")
        If intorder_by > 0 Then
            sOrderby = Str.TrimCRLF(oSql.Mid(intorder_by))
        Else
            ' Without ORDER the end marker is one past the last character, so the clause before it
            ' takes everything to the end; HAVING, GROUP and WHERE fall back the same way.
            intorder_by = oUpperSql.Len + 1
        End If
        intHaving = oUpperSql.InStrRev("HAVING")
        If intHaving > 0 Then
            sHaving = Str.TrimCRLF(oSql.Mid(intHaving, intorder_by - intHaving))
        Else
            intHaving = intorder_by
        End If

        intGroup_By = oUpperSql.InStrRev("GROUP")
        If intGroup_By > 0 Then
            sGroupby = Str.TrimCRLF(oSql.Mid(intGroup_By, intHaving - intGroup_By))
        Else
            intGroup_By = intHaving
        End If

        '---------------------
        '括弧内は無視
        '--------------------
        regex = New System.Text.RegularExpressions.Regex("\([^()]*\)")
        match = regex.Match(oSqlIgnoreBracket)
        While match.Success
            ' Each bracket pair, innermost first, is overwritten with spaces of its own length, so
            ' positions found in this copy still index oUpperSql. WHERE and FROM inside brackets
            ' are therefore skipped.
            oSqlIgnoreBracket = regex.Replace(oSqlIgnoreBracket, Function(m) Str.StringsMake(" ", m.Length))
            match = regex.Match(oSqlIgnoreBracket)

        End While
        ' Square-bracketed text is blanked too, with a greedy pattern that spans from the first [
        ' to the last ].
        regex = New System.Text.RegularExpressions.Regex("\[.*\]")
        match = regex.Match(oSqlIgnoreBracket)
        While match.Success
            oSqlIgnoreBracket = System.Text.RegularExpressions.Regex.Replace(oSqlIgnoreBracket, regex.ToString, Str.StringsMake(" ", match.Length))
            match = regex.Match(oSqlIgnoreBracket)
        End While

        intWhere = oSqlIgnoreBracket.InStrRev("WHERE")
        If intWhere > 0 Then
            sWhere = Str.TrimCRLF(oSql.Mid(intWhere, intGroup_By - intWhere))
        Else
            intWhere = intGroup_By
        End If

        intFrom = oSqlIgnoreBracket.InStrRev("FROM")
        ' Without a FROM outside brackets the parse returns False, after the HAVING, GROUP BY,
        ' FROM and WHERE fields are emptied.
        If intFrom = 0 Then
            Clear()
            Return False
        End If
        sFrom = Str.TrimCRLF(oSql.Mid(intFrom, intWhere - intFrom))

        sSelect = Str.TrimCRLF(oSql.Left(intFrom - 1))
        ' An upper-cased copy of the select part is used to find the commas between items. Its
        ' square-bracketed text is replaced by # of equal length, so commas inside [ ] do not
        ' split items.
        strSelect = New Str(Str.TrimCRLF(oUpperSql.Left(intFrom - 1)))
        match = regex.Match(strSelect)
        While match.Success
            strSelect = System.Text.RegularExpressions.Regex.Replace(strSelect, regex.ToString, Str.StringsMake("#", match.Length))
            match = regex.Match(strSelect)
        End While

        ' SELECT is masked the same way, and the scan starts just after it, at position 7.
        strSelect = strSelect.Replace("SELECT", Str.StringsMake("#", Len("SELECT")))
        intStartSelect = Str.Len("SELECT") + 1
        i = 0

        ' Each pass takes the text from intStartSelect to the next comma as one item. It then
        ' overwrites everything up to that comma with #, so the next search finds the following
        ' comma. When no comma is left, the remainder is taken and the loop ends. For example,
        ' SELECT a, b AS x gives the items A and B AS X.
        intEndSelect = strSelect.InStr(intStartSelect, ",")
        Do
            c = CApp.DB.GetDBCol
            If intEndSelect = 0 Then
                s = New Str(strSelect.Mid(intStartSelect)).Trim
            Else
                s = New Str(strSelect.Mid(intStartSelect, intEndSelect - intStartSelect)).Trim
            End If
            c.sSelect = s

            ' With AS, the text after the last AS is the column name and the text before it the
            ' expression. Otherwise the name is the text after the last dot, so T.CODE becomes
            ' CODE. Names come from the upper-cased copy.
            i = s.InStrRev(" AS ")
            If i > 0 Then
                c.ColumnName = s.Mid(i + 4).Trim
                c.sSelectInside = s.Left(i)
            Else
                c.ColumnName = GetNoAliasColumnName(s)
                c.sSelectInside = s
            End If
            If intEndSelect = 0 Then
                strSelect = ""
            Else
                strSelect = Str.StringsMake("#", intEndSelect) & strSelect.Mid(intEndSelect + 1)
            End If

            intStartSelect = intEndSelect + 1
            intEndSelect = strSelect.InStr(intStartSelect, ",")

            oCols.Add(c.ColumnName, c)
        Loop Until strSelect.IsSP

        ' With enum_WithSchema.No only the clause split and the column list are produced, and no
        ' query is run.
        If weWithSchema = enum_WithSchema.No Then
            Return True
        End If
        '----------------------
        'スキーマを取得
        '-----------------------
        co = New CSql
        ' The statement is rebuilt without ORDER BY and limited to one row to read column
        ' metadata; any [WHERE] placeholder is removed before running.
        co.Add(sSelect)
        co.Add(sFrom)
        co.Add(sWhere)
        co.Add(sGroupby)
        co.Add(sHaving)

        co.Add(New Str("LIMIT 1"))
        co.Val = co.Replace("[WHERE]", "")
        If CApp.DB.GetRecord(co, IDB.enum_WithSchema.No) = True Then
            For i = 0 To CApp.DB.ColsCount - 1
                c = CApp.DB(i)
                ' The database's column object replaces the parsed one but keeps the parsed
                ' expression, so each returned column name must already be a key in oCols.
                c.sSelectInside = oCols(c.ColumnName).sSelectInside
                oCols(c.ColumnName) = c
            Next

        End If
        '----------------
        ' maxlengeth を取得
        '----------------
        co.Val = co.Replace("[WHERE]", "")
        ' Max lengths are copied by position, so the i-th result column has to match the i-th
        ' select item.
        dt = New CDatatable(co, CDatatable.enum_GetSchema.Yes)
        For i = 0 To oCols.Count - 1
            c = oCols.Itembyindex(i)
            c.MaxLength = dt.Columns(i).MaxLength
        Next
        '----------------
        '表示長を求める
        '----------------
        co.Clear()
        ' One max(length(...)) per column of the statement's rows, with no LIMIT, gives the
        ' widest value as the display length. Each value is taken as text (|| ''), so number
        ' columns and aggregates have a length too. The trailing comma after the last item is
        ' cut below.
        co.Add(New Str("SELECT"))
        For i = 0 To oCols.Count - 1
            c = oCols.Itembyindex(i)

            co.Add(New Str("max(length(" + GetNoAliasColumnName(c.ColumnName) + " || '')) AS " + GetNoAliasColumnName(c.ColumnName) + ","))
        Next
        co.Val = Str.TrimCRLF(co)
        ' TrimCRLF just before makes the comma after the last item the final character, so
        ' dropping one character removes it.
        co.Val = co.Left(co.Len - 1) & vbCrLf
        co.Add(New Str("FROM ("))
        co.Add(sSelect)
        co.Add(sFrom)
        co.Add(sWhere)
        co.Add(sGroupby)
        co.Add(sHaving)
        co.Add(New Str(") T"))
        co.Val = co.Replace("[WHERE]", "")
        If CApp.DB.GetRecord(co, IDB.enum_WithSchema.No) = True Then
            For i = 0 To oCols.Count - 1
                c = oCols.Itembyindex(i)

                ' Each width is read back under the unqualified column name, the alias given to it
                ' in the query above.
                c.iDispLength = CApp.DB(GetNoAliasColumnName(c.ColumnName)).iNum
            Next
        End If

        ' Text columns, and other columns whose name ends in 名, are marked full-width; all others
        ' are Unknown.
        For Each c In oCols
            If c.sDbColTypeName = "text" Then
                c.eZenkaku = IDBCol.enum_Zenkaku.Yes
            Else
                If Str.Right(c.ColumnName, 1) = "名" Then
                    c.eZenkaku = IDBCol.enum_Zenkaku.Yes
                Else
                    ' []や()内で「名」が使われている場合は判定できないからUnknownにしている。
                    c.eZenkaku = IDBCol.enum_Zenkaku.Unknown
                End If
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Returns the part after the last dot, or the whole name when there is no dot, so T.NAME gives
    ''' NAME.
    ''' </summary>
    Private Function GetNoAliasColumnName(wsSrc As String) As String
        Dim i As Integer
        i = Str.InStrRev(wsSrc, ".")
        If i > 0 Then
            Return Str.Mid(wsSrc, i + 1)
        End If
        Return wsSrc

    End Function
    Public Sub Clear()
        sHaving = ""
        sGroupby = ""
        sFrom = ""
        sWhere = ""
    End Sub
    Public Enum enum_WithSchema
        Yes = 0
        No = 1
    End Enum
    ''' <summary>
    ''' Parses at construction and keeps the outcome in bSuccess, which callers check instead of a
    ''' return value.
    ''' </summary>
    Public Sub New(ByVal wsSql As String, Optional ByVal weWithSchema As enum_WithSchema = enum_WithSchema.Yes)
        bSuccess = Parse(wsSql, weWithSchema)
    End Sub
    Function Count() As Integer
        Return oCols.Count
    End Function
    ''' <summary>
    ''' Columns by their position in the select list.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal wiIndex As Integer) As IDBCol
        Get
            Return oCols.Itembyindex(wiIndex)
        End Get
    End Property
    ''' <summary>
    ''' Created again on read if it has been set to Nothing.
    ''' </summary>
    Public Property oCols() As CDic(Of String, IDBCol)
        Get
            If IsNothing(p_oCols) Then
                p_oCols = New CDic(Of String, IDBCol)
            End If
            Return p_oCols
        End Get
        Set(value As CDic(Of String, IDBCol))
            p_oCols = value
        End Set
    End Property
    Private p_oCols As New CDic(Of String, IDBCol)
End Class
''' <summary>
''' Tracks pending asynchronous results so callers can limit how many run at once and wait for all
''' of them.
''' </summary>
Public Class CThread
    Public Sub New()
        oResult = New List(Of IAsyncResult)
        bWait = False
    End Sub
    Protected Property bWait As Boolean
    Protected Property oResult As List(Of IAsyncResult)
    ''' <summary>
    ''' Returns False when more than 20 results are held, or while Wait is running, so no new work
    ''' should be started. With exactly 20 held it still returns True; with 21 it returns False.
    ''' </summary>
    Function Check() As Boolean
        If oResult.Count > 20 Then
            Return False
        End If
        If bWait = True Then
            Return False
        End If

        Return True
    End Function
    Public Sub Add(oRes As IAsyncResult)
        oResult.Add(oRes)
    End Sub
    ''' <summary>
    ''' Results leave the list only through Remove; completed ones are not dropped here.
    ''' </summary>
    Public Sub Remove(oRes As IAsyncResult)
        oResult.Remove(oRes)
    End Sub
    ''' <summary>
    ''' Blocks on each held result's wait handle in turn until all are signalled, and bWait makes
    ''' Check return False meanwhile. The list itself is left as it was.
    ''' </summary>
    Sub Wait()
        bWait = True
        For Each out In oResult
            out.AsyncWaitHandle.WaitOne()

        Next

        bWait = False
    End Sub
End Class
