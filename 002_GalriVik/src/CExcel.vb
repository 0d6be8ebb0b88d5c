' Builds a report sheet from an Excel template book by reading definition sheets and filling
' database rows into it, on top of a small wrapper around an Excel automation instance. FormatSlit
' copies the template file and opens the copy. It duplicates the 帳票 sheet, reads section and
' column definitions into oSection and oColDef, and runs MakeData once per section. It then hides
' the listed sheets, saves and closes. MakeData copies format ranges to temporary sheets, queries
' the rows, and writes each row at a moving cell position, adding page breaks and page numbers.
' Sections share oSectionCurrentLoc, where each records its last written position so that a later
' section's start expression, evaluated by CParseCellCalc, can refer to it.
Imports Microsoft.Office.Interop.Excel
Public Class CExcel

    Const pC_sSectionDefSheetName As String = "セクション定義" REM 対象帳票のセクション、行制御含めた定義
    Const pC_sColumnDefSheetName As String = "項目定義" REM 対象帳票のカラムの定義およびセクションに対する制御
    Const pC_sUnvisibleDefSheetName As String = "非表示シート" REM 処理終了時に非表示にするシートを定義
    Const pC_sSrcSheetName As String = "帳票" REM 対象帳票、テンプレート


    ''' <summary>
    ''' Inputs for one MakeData call; FormatSlit fills one instance per section and reuses that same
    ''' instance for every section, overwriting its fields.
    ''' </summary>
    Public Class CMakeData_Parameter
        Public sSheetName As String
        Public sSQL As String
        Public sSectionName As String = ""
        ''' <summary>
        ''' MakeData sets this to the query's row count when the section has a page number cell, and
        ''' counts the page total only while it is above zero.
        ''' </summary>
        Public lMaxRecCount As Long

        Public oSecdef As CSectionDef
        ''' <summary>
        ''' Column definitions of this section only, keyed by column name.
        ''' </summary>
        Public oColdef As CDic(Of String, CColDef)
        ''' <summary>
        ''' Extra condition put in place of [WHERE] in the section SQL; an empty value just removes
        ''' the placeholder.
        ''' </summary>
        Public sWhere As String
    End Class

    ''' <summary>
    ''' Column definitions grouped first by section name, then by column name, as FormatSlit reads
    ''' them from the column definition sheet.
    ''' </summary>
    Dim p_oColDef As New CDic(Of String, CDic(Of String, CColDef))
    Public Property oColDef As CDic(Of String, CDic(Of String, CColDef))
        Get
            Return p_oColDef
        End Get
        Set(value As CDic(Of String, CDic(Of String, CColDef)))
            p_oColDef = value
        End Set
    End Property

    ''' <summary>
    ''' One row of the column definition sheet: where a value goes relative to its section's base
    ''' cell, and which format is pasted there.
    ''' </summary>
    Public Class CColDef
        Public sSectionName As String
        Public sColumnName As String
        Public sDBColumnName As String
        Public sLoc As String
        ''' <summary>
        ''' Used only when the section direction is OFFSET: names of DB columns whose per-row values
        ''' give the X and Y offsets.
        ''' </summary>
        Public sOffsetDBColumnNameX As String
        Public sOffsetDBColumnNameY As String

        Public sCellFormatCell As String
        ''' <summary>
        ''' Pasted copy of sCellFormatCell on a temporary sheet, set by MakeData.
        ''' </summary>
        Public oCellFromatCell As Range

        ''' <summary>
        ''' Fixed offset from the section base, filled by the sBaseLoc setter.
        ''' </summary>
        Public oOffsetLoc As New CLoc
        Public Function GetLoc() As CLoc
            Return New CLoc(sLoc)
        End Function

        Dim p_sBaseLoc As String
        Public Property sBaseLoc As String
            Get
                Return p_sBaseLoc
            End Get
            Set(value As String)
                p_sBaseLoc = value

                ' The offset is this column's cell minus the base cell, so sLoc must already be
                ' set. For example, sLoc "D7" with base "B5" gives X 4-2 = 2 and Y 7-5 = 2.
                Dim oSectionBaseLoc As New CLoc(p_sBaseLoc)
                Dim oMyLoc As CLoc = GetLoc()

                oOffsetLoc.X = oMyLoc.X - oSectionBaseLoc.X
                oOffsetLoc.Y = oMyLoc.Y - oSectionBaseLoc.Y
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One row of the section definition sheet: where a section starts, how it advances per row,
    ''' how it pages, and the SQL that feeds it.
    ''' </summary>
    Public Class CSectionDef
        Public sSectionName As String
        Public sBaseLoc As String
        Public sBaseStartLoc As String REM BaseLocで示された開始位置の基となるセル位置
        ''' <summary>
        ''' MakeData recognises LAND (each row moves one column right), PORT (one row down) and
        ''' OFFSET (offsets taken from the data); any other value leaves the position where it is.
        ''' </summary>
        Public sInsertDirection As String
        Public sPageDetailLines As String
        ''' <summary>
        ''' Comma-separated DB column names whose joined values form the page break key.
        ''' </summary>
        Public sBreakKeys As String
        Public sPageNoLoc As String
        Public sPageNoFormat As String
        Public sCellFormatPage As String REM ページタイトルの書式設定
        Public sCellFormatLine As String REM LAND左端、PORT上端の書式設定
        Public sCellFormatCell As String REM セルの一般書式設定
        ''' <summary>
        ''' Pasted copies of the format ranges on temporary sheets; MakeData sets them before it
        ''' writes any row.
        ''' </summary>
        Public oCellFormatCell As Range
        Public oCellFormatPage As Range
        Public oCellFormatLine As Range
        Public iCellFormtLineColumn As Integer REM 書式設定したR領域（A領域）が何列であるか
        Public sDetailNextBaseAddVal As String
        Dim p_sSql As String
        Public Property sSql As String
            Get
                Return p_sSql
            End Get
            Set(value As String)
                p_sSql = value
            End Set
        End Property
        Public p_iPageDetailLines As Integer
        ''' <summary>
        ''' Rows per page as a number. It is -1 when the text is blank or not an integer, which
        ''' MakeData treats as no line limit, so only break-key changes start new pages.
        ''' </summary>
        Public ReadOnly Property iPageDetailLines As Integer
            Get
                If Str.IsSP(sPageDetailLines) Then Return -1
                Dim i As Integer
                If Not Integer.TryParse(sPageDetailLines, i) Then Return -1
                Return i
            End Get
        End Property
        ''' <summary>
        ''' Fills in the page number format: "[PAGENUM]/[MAXPAGE]" with 2 and 5 gives "2/5". With a
        ''' total of 0, the [MAXPAGE] token is left in the text.
        ''' </summary>
        Public Function GetPageNo(iPageNo As Integer, iMaxPageNo As Integer) As String
            Dim sFormat = sPageNoFormat
            sFormat = Str.Replace(sFormat, "[PAGENUM]", iPageNo.ToString)
            If 0 < iMaxPageNo Then
                sFormat = Str.Replace(sFormat, "[MAXPAGE]", iMaxPageNo.ToString)
            End If
            Return sFormat
        End Function
        Public Function GetPageHeight() As Integer REM ページ全体の高さを返す
            ' Height is the row count of the pasted page format range, so oCellFormatPage must
            ' have been set by MakeData; a 40-row range gives 40.
            Return oCellFormatPage.Rows.Count
        End Function
    End Class
    Dim p_oSection As New CDic(Of String, CSectionDef)
    Public Property oSection As CDic(Of String, CSectionDef)
        Get
            Return p_oSection
        End Get
        Set(value As CDic(Of String, CSectionDef))
            p_oSection = value
        End Set
    End Property
    Dim p_oSectionCurrentLoc As CDic(Of String, CLoc)
    ''' <summary>
    ''' Created on first read. MakeData stores a copy of each section's last written position here,
    ''' and CParseCellCalc reads it for [name] terms.
    ''' </summary>
    Public Property oSectionCurrentLoc As CDic(Of String, CLoc)
        Get
            If IsNothing(p_oSectionCurrentLoc) Then
                p_oSectionCurrentLoc = New CDic(Of String, CLoc)
            End If
            Return p_oSectionCurrentLoc
        End Get
        Set(value As CDic(Of String, CLoc))
            p_oSectionCurrentLoc = value
        End Set
    End Property

    Public Function WorkSheet(wsSheetName As String) As Worksheet
        ' Application.Worksheets looks the name up in the active workbook.
        Return oExcel.Worksheets(wsSheetName)
    End Function
    Public Sub SelectSheet(wsSheetName As String)
        ' Sets the sheet that the cell accessors and Cell helpers read and write.
        oCurentWorksheet = oExcel.Worksheets(wsSheetName)
    End Sub
    Dim p_oCurentWorksheet As Worksheet
    Public Property oCurentWorksheet As Worksheet
        Get
            Return p_oCurentWorksheet
        End Get
        Set(value As Worksheet)
            p_oCurentWorksheet = value
        End Set
    End Property

    ''' <summary>
    ''' Cells takes the row first, so X is the column and y is the row: (3, 5) addresses C5.
    ''' </summary>
    Default Public Property oCellValStr(X As Integer, y As Integer) As String
        Get
            Return CStr(CType(oCurentWorksheet.Cells(y, X), Range).Value)
        End Get
        Set(ByVal Value As String)
            CType(oCurentWorksheet.Cells(y, X), Range).Value = Value
        End Set
    End Property
    Default Public Property oCellValStr(oLoc As CLoc) As String
        Get
            Return Me.oCellValStr(oLoc.X, oLoc.Y)
        End Get
        Set(value As String)
            Me.oCellValStr(oLoc.X, oLoc.Y) = value
        End Set
    End Property
    Default Public Property oCellValStr(wX As String, wY As Integer) As String
        Get
            ' A Nothing result is turned into "", so callers always get a string they can test for
            ' blank.
            If IsNothing(Me.oCellValStr(GetXLoc(wX), wY)) Then Return ""
            Return Me.oCellValStr(GetXLoc(wX), wY)
        End Get
        Set(ByVal Value As String)
            Me.oCellValStr(GetXLoc(wX), wY) = Value
        End Set
    End Property
    Shared Function GetXLoc(wX As String) As Integer REM A1形式のX座標をR1C1形式に変換する
        ' Asc reads only the first character, so single letters map to columns 1 to 26: "c" is
        ' upper-cased to "C", and 67 - 65 + 1 = 3.
        Return Asc(UCase(wX)) - 65 + 1
    End Function
#Region "Excel"
    Dim p_oExcelObj As Application '操作対象のEXCELのオブジェクト
    Dim p_oExcelWb As Workbook '操作対象のEXCELのオブジェクト
    Dim p_bExcelObjCreated As Boolean 'EXCEL制御オブジェクトの有無
    Dim p_bWorkBookOpend As Boolean 'ワークブックの有無
    ''' <summary>
    ''' Full path of EXCEL.EXE, recorded by CreateObj and used to launch Excel in EXECMOD.
    ''' </summary>
    Dim p_sExcelPath As String

    Dim p_sBookName As String


    Enum Enum_InitArg
        CreateObj
        NoCreateObj
    End Enum
    ''' <summary>
    ''' OLEServer opens the book in the automation instance; EXECMOD starts a separate Excel process
    ''' on the file.
    ''' </summary>
    Enum Enum_OpenMode
        OLEServer
        EXECMOD

    End Enum
    Public Function Init(Optional ByRef w_eCreateObj As Enum_InitArg = Enum_InitArg.CreateObj) As Boolean
        ' Both ownership flags are reset, so Close and DropObj act only on what is created after
        ' this call.
        p_bExcelObjCreated = False
        p_bWorkBookOpend = False

        If w_eCreateObj = Enum_InitArg.CreateObj Then
            If Not CreateObj() Then Return False
        End If

        Return True
    End Function
    'EXCELのオブジェクトを作成
    Protected Function CreateObj() As Boolean

        Try
            ' A live object already in p_oExcelObj is reused without being marked as created here,
            ' so DropObj will not quit it.
            If isExcelObj(p_oExcelObj) Then Return True

            p_oExcelObj = CreateObject("Excel.Application")
            ' The folder is taken from the running instance, so EXECMOD can start the same
            ' executable.
            p_sExcelPath = p_oExcelObj.Application.Path & "\" & "EXCEL.EXE"
            p_oExcelObj.Visible = False
            p_bExcelObjCreated = True
            Return True
        Catch ex As Exception
            Errors(ex)
            Return False
        End Try
    End Function
    REM オブジェクトの有無を返す
    Private Function isExcelObj(ByRef w_oObj As Application) As Boolean
        Dim c As Integer
        Try
            ' Reading Workbooks.Count is a probe: Nothing or an unusable instance throws, and that
            ' counts as no object.
            c = w_oObj.Workbooks.Count
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    REM EXCEL制御処理終了処理
    Public Function Close() As Boolean
        ' The workbook is closed first, discarding changes. Excel is quit only if this object
        ' created it.
        If p_bWorkBookOpend Then Call CloseWorkBook()
        If p_bExcelObjCreated Then
            If Not DropObj() Then Return False
        End If

        Return True

    End Function
    Public Function DropObj() As Boolean
        If Not p_bExcelObjCreated Then Return True
        Try
            p_oExcelObj.Quit()
            p_oExcelObj = Nothing
            p_bExcelObjCreated = False
        Catch ex As Exception
            Errors(ex)
            Return False
        End Try
        Return True
    End Function
    REM ワークブックを開く
    REM ブックにパスワードが設定されている場合、パスワードをwPwdに設定する
    Public Function OpenWorkBook(ByRef w_sBookName As String, Optional ByRef wi_eOpenMode As Enum_OpenMode = Enum_OpenMode.OLEServer, Optional ByRef sPwd As String = "") As Boolean

        If wi_eOpenMode = Enum_OpenMode.EXECMOD Then
            ' Without a known path, an instance is started and quit only to record the EXCEL.EXE
            ' location. The book is then opened by a new process, whose workbook this object does
            ' not track.
            If Str.IsSP(p_sExcelPath) Then
                CreateObj()
                DropObj()
            End If
            Dim s As String = p_sExcelPath & " /e " & ControlChars.Quote & w_sBookName & ControlChars.Quote
            CApp.Shell(s, CApp.Enum_WaitProcess.No)
        Else

            If Not p_bExcelObjCreated Then
                If Not CreateObj() Then Exit Function
            End If


            ' Only one workbook is tracked; a second open only warns and keeps the first one.
            If p_bWorkBookOpend Then
                Warning("既にブックは開かれています。")
            Else

                Try
                    ' sPwd is passed as both the open password and the write-reservation password.
                    p_oExcelObj.Workbooks.Open(w_sBookName, , , , sPwd, sPwd)

                    ' The book just opened is the active one, and it is kept as the tracked
                    ' workbook.
                    p_oExcelWb = p_oExcelObj.ActiveWorkbook
                    p_bWorkBookOpend = True
                    p_sBookName = w_sBookName
                Catch ex As Exception
                    Errors(ex)
                    Exit Function
                End Try
                Return True
            End If

        End If
    End Function
    Public Function CloseWorkBook() As Boolean
        If Not p_bWorkBookOpend Then Return True
        Try
            ' Unsaved changes are discarded; call Save or SaveAs first to keep them.
            p_oExcelWb.Close(SaveChanges:=False)
            p_bWorkBookOpend = False
        Catch ex As Exception
            Errors(ex)
            Exit Function
        End Try
        Return True
    End Function
    REM エクセルオペレーションマクロ起動 
    Public Function RunMacro(ByRef sFuncName As String, ParamArray Arg() As String) As Boolean
        Dim iArgIdx As Integer
        ' An empty ParamArray has UBound -1, so the case value is the argument count minus one.
        iArgIdx = UBound(Arg)
        If Not p_bExcelObjCreated Then
            Info("Excelのオブジェクトが作成されていません。")
            Return False
        End If
        If Not p_bWorkBookOpend Then
            Info("マクロを実行するブックが開かれていません。")
            Return False
        End If
        Try

            ' Application.Run takes macro arguments by position, so each count from zero to five
            ' has its own call; six or more are refused.
            Select Case iArgIdx
                Case -1
                    p_oExcelObj.Run(sFuncName)
                Case 0
                    p_oExcelObj.Run(sFuncName, Arg(0))
                Case 1
                    p_oExcelObj.Run(sFuncName, Arg(0), Arg(1))
                Case 2
                    p_oExcelObj.Run(sFuncName, Arg(0), Arg(1), Arg(2))
                Case 3
                    p_oExcelObj.Run(sFuncName, Arg(0), Arg(1), Arg(2), Arg(3))
                Case 4
                    p_oExcelObj.Run(sFuncName, Arg(0), Arg(1), Arg(2), Arg(3), Arg(4))
                Case Else
                    Errors("Excelマクロの引数が定義範囲外です。")
                    Return False
            End Select

        Catch ex As Exception
            Errors(ex)
            Return False
        End Try

        Return True
    End Function
    Function GetExcelObj() As Application
        Return p_oExcelObj
    End Function


    ''' <summary>ブックを保存するメソッド</summary>
    ''' <returns>ブールで返す</returns>
    Public Function Save() As Boolean
        If Not p_bWorkBookOpend Then Return False
        p_oExcelWb.Save()
        Return True
    End Function
    Enum Enum_SaveAs
        Replace
        NoReplace
    End Enum
    ''' <summary>ブックにパスワードを設定し、保存するメソッド</summary>
    ''' <param name="wi_bReplace">既存のファイルを置き換える場合True</param>
    ''' <param name="sPwd">新しいファイルにパスワードを設定する場合、パスワードを指定</param>
    ''' <param name="wi_sBookName">新しいブックのパスを指定</param>
    ''' <returns>ブールで返す</returns>
    Public Function SaveAs(ByRef wi_sBookName As String, Optional ByRef wi_bReplace As Enum_SaveAs = Enum_SaveAs.NoReplace, Optional ByRef sPwd As String = "") As Boolean
        ' Without an open workbook the function returns False.
        If Not p_bWorkBookOpend Then Exit Function
        If wi_bReplace = Enum_SaveAs.Replace Then
            Try
                ' Deleting the target first lets SaveAs write to that path; a failed delete, such
                ' as when the file is missing, is ignored.
                Kill(wi_sBookName)
            Catch ex As Exception

            End Try
        End If
        ' The third positional argument is the password needed to open the saved file.
        p_oExcelWb.SaveAs(wi_sBookName, , sPwd, , , , XlSaveAsAccessMode.xlNoChange, , , , , )

        Return True

    End Function
    ''' <summary>シートコピー処理メソッド</summary>
    ''' <param name="wi_sFrom">コピーするシート名を指定</param>
    ''' <param name="wi_sTo">新規シート名を指定</param>
    ''' <returns>ブールで返す</returns>
    ''' <remarks>末尾のシートの後にコピーを追加する</remarks>

    Public Function CopySheet(ByRef wi_sFrom As String, ByRef wi_sTo As String) As Boolean

        If Not p_bWorkBookOpend Then Exit Function
        Try
            Dim oLastSheet As Worksheet = GetLastSheet()
            Dim oTargetSheet As Worksheet = p_oExcelWb.Worksheets(wi_sFrom)

            ' Copy with only the After argument places the copy right after the former last sheet,
            ' so it is found again through oLastSheet.Next.
            oTargetSheet.Copy(, oLastSheet)
            oTargetSheet = oLastSheet.Next
            oTargetSheet.Activate()
            oTargetSheet.Name = wi_sTo
            oTargetSheet = Nothing
            oLastSheet = Nothing

        Catch ex As Exception
            Errors(ex)
            Exit Function
        End Try
        Return True
    End Function
    REM 末尾のシートを返します。
    Public Function GetLastSheet() As Worksheet
        Return CType(p_oExcelWb.Sheets(p_oExcelWb.Sheets.Count), Worksheet)
    End Function


    REM ワークシート全体をパスワードで保護する
    Public Function ProtectBook(ByRef wi_sPwd As String) As Boolean
        ' Acts on the application's active workbook rather than on p_oExcelWb.
        p_oExcelObj.ActiveWorkbook.Protect(Password:=wi_sPwd)
        Return True
    End Function
    REM ワークシートをパスワードで保護する
    Public Function ProtectSheet(ByRef wi_sSheet As String, ByRef wi_sPwd As String) As Boolean
        Dim oSheet As Worksheet
        If Not isExcelObj(p_oExcelObj) Then
            Warning("EXCEL帳票作成処理でEXCELがオープンされていません。")
            Return False
        End If
        With p_oExcelObj
            oSheet = .Sheets(wi_sSheet)
            oSheet.Select()
            oSheet.Protect(Password:=wi_sPwd)
        End With

        Return True
    End Function
    REM ワークブックにパスワードを設定
    Public Function SetPwd(ByRef wi_sPwd As String) As Boolean
        p_oExcelObj.ActiveWorkbook.Password = wi_sPwd
        Return True
    End Function

    Public Function UnprotectBook(ByRef wi_sPwd As String) As Boolean
        p_oExcelObj.ActiveWorkbook.Unprotect(Password:=wi_sPwd)
        Return True
    End Function
    Public Function Excel_UnprotectSheet(ByRef wi_sSheet As String, ByRef wi_sPwd As String) As Boolean
        Dim oSheet As Worksheet
        If Not isExcelObj(p_oExcelObj) Then
            Warning("EXCEL帳票作成処理でEXCELがオープンされていません。")
            Return False
        End If
        With p_oExcelObj
            oSheet = .Sheets(wi_sSheet)
            oSheet.Select()
            oSheet.Unprotect(Password:=wi_sPwd)
        End With

        Return True
    End Function
#End Region


    Public Property oExcel As Application
        Get
            Return p_oExcelObj
        End Get
        Set(value As Application)
            p_oExcelObj = value
        End Set
    End Property
    Protected Property oWhere As CDic(Of String, String)
        Get
            ' Per-section extra SQL conditions, created on first use; AddWhere fills it and
            ' FormatSlit looks each section up.
            If IsNothing(p_oWhere) Then
                p_oWhere = New CDic(Of String, String)
            End If
            Return p_oWhere
        End Get
        Set(value As CDic(Of String, String))
            p_oWhere = value
        End Set
    End Property
    Private p_oWhere As CDic(Of String, String)

    Public Sub AddWhere(wsSection As String, wsWhere As String)
        ' Must be called before FormatSlit. The text is inserted after " AND " in that section's
        ' SQL.
        oWhere.Add(wsSection, wsWhere)
    End Sub

    Public Function FormatSlit(wsSrcBookName As String, wsNewBookName As String, Optional wsNewSheetName As String = "") As Boolean REM ひな系からブックをコピーし出力する
        If Str.IsSP(wsNewSheetName) Then
            wsNewSheetName = "帳票_Formated"
        End If
        ' The template file is copied first, so only the copy is opened and saved; a failed copy
        ' stops the run.
        If Not CApp.FileCopy(wsSrcBookName, wsNewBookName) Then Return False
        Me.OpenWorkBook(wsNewBookName)
        Me.CopySheet(pC_sSrcSheetName, wsNewSheetName)

        Dim oCurrentLoc As CLoc

        Call SelectSheet(pC_sSectionDefSheetName)
        ' Section rows start at row 3 and end at the first row whose column A is blank; columns A
        ' to M hold the fields in the order read below.
        oCurrentLoc = New CLoc("A", 3)

        Do Until Str.IsSP(oCellValStr(oCurrentLoc))
            Dim oSectionDef As New CSectionDef

            oSectionDef.sSectionName = oCellValStr("A", oCurrentLoc.Y)
            oSectionDef.sBaseLoc = oCellValStr("B", oCurrentLoc.Y)
            oSectionDef.sBaseStartLoc = oCellValStr("C", oCurrentLoc.Y)
            oSectionDef.sInsertDirection = oCellValStr("D", oCurrentLoc.Y)
            oSectionDef.sPageDetailLines = oCellValStr("E", oCurrentLoc.Y)
            oSectionDef.sBreakKeys = oCellValStr("F", oCurrentLoc.Y)
            oSectionDef.sPageNoLoc = oCellValStr("G", oCurrentLoc.Y)
            oSectionDef.sPageNoFormat = oCellValStr("H", oCurrentLoc.Y)

            oSectionDef.sCellFormatPage = oCellValStr("I", oCurrentLoc.Y)
            oSectionDef.sCellFormatLine = oCellValStr("J", oCurrentLoc.Y)
            oSectionDef.sCellFormatCell = oCellValStr("K", oCurrentLoc.Y)

            oSectionDef.sDetailNextBaseAddVal = oCellValStr("L", oCurrentLoc.Y)

            oSectionDef.sSql = New CSql(oCellValStr("M", oCurrentLoc.Y))

            ' Section names are dictionary keys, so each row must name a different section.
            Me.oSection.Add(oSectionDef.sSectionName, oSectionDef)
            oCurrentLoc.Y += 1
        Loop
        Call SelectSheet(pC_sColumnDefSheetName)
        oCurrentLoc = New CLoc("A", 3)
        Dim sCurrentSection As String = ""
        Do Until Str.IsSP(oCellValStr(oCurrentLoc))
            ' Rows of one section must be consecutive, because a new inner dictionary is added
            ' whenever column A differs from the previous row.
            If sCurrentSection <> oCellValStr("A", oCurrentLoc.Y) Then
                sCurrentSection = oCellValStr("A", oCurrentLoc.Y)
                oColDef.Add(sCurrentSection, New CDic(Of String, CColDef))
            End If
            Dim oColumnDef As New CColDef
            oColumnDef.sSectionName = oCellValStr("A", oCurrentLoc.Y)
            ' Column rows whose section is not on the section sheet are skipped, so they are never
            ' laid out.
            If Not oSection.ContainsKey(oColumnDef.sSectionName) Then
                oCurrentLoc.Y += 1
                Continue Do
            End If

            oColumnDef.sColumnName = oCellValStr("B", oCurrentLoc.Y)
            oColumnDef.sDBColumnName = oCellValStr("C", oCurrentLoc.Y)
            oColumnDef.sLoc = oCellValStr("D", oCurrentLoc.Y)
            oColumnDef.sOffsetDBColumnNameX = oCellValStr("E", oCurrentLoc.Y)
            oColumnDef.sOffsetDBColumnNameY = oCellValStr("F", oCurrentLoc.Y)
            oColumnDef.sCellFormatCell = oCellValStr("G", oCurrentLoc.Y)
            ' Assigned after sLoc because the setter computes the offset from it.
            oColumnDef.sBaseLoc = Me.oSection.Item(oColumnDef.sSectionName).sBaseLoc
            oColDef(oColumnDef.sSectionName).Add(oColumnDef.sColumnName, oColumnDef)
            oCurrentLoc.Y += 1
        Loop

        ' One parameter object serves all sections; MakeData receives it by reference in turn.
        Dim oParam As New CMakeData_Parameter
        For Each oSectionDef As CSectionDef In Me.oSection
            oParam.sSheetName = wsNewSheetName
            oParam.sSQL = oSectionDef.sSql
            oParam.sSectionName = oSectionDef.sSectionName
            oParam.oSecdef = oSectionDef
            oParam.oColdef = oColDef(oSectionDef.sSectionName)
            If oWhere.ContainsKey(oSectionDef.sSectionName) Then
                oParam.sWhere = oWhere.Item(oSectionDef.sSectionName)
            Else
                oParam.sWhere = ""
            End If
            If Not Str.IsSP(oSectionDef.sPageNoLoc) Then
                oParam.lMaxRecCount = 0
            End If
            ' Sections run in the dictionary's enumeration order, and a section can refer only to
            ' positions already recorded by earlier ones.
            If Not MakeData(oParam) Then Return False
        Next

        Call SelectSheet(pC_sUnvisibleDefSheetName)
        oCurrentLoc = New CLoc("A", 3)
        Do Until Str.IsSP(oCellValStr(oCurrentLoc))
            ' Listed sheets become very hidden, which the Excel user interface cannot undo.
            Me.WorkSheet(Me.oCellValStr(oCurrentLoc)).Visible = XlSheetVisibility.xlSheetVeryHidden
            oCurrentLoc.Y += 1
        Loop
        SelectSheet(wsNewSheetName)
        Try
            ' Selecting A1 leaves the output open at its top; a failure here does not stop the
            ' save.
            Cell(1, 1).Select()
        Catch ex As Exception

        End Try

        ' Save writes the copied book in place. Close then shuts the workbook, and the Excel
        ' instance if this object created it.
        Me.Save()
        Me.Close()

        Debug.Print(wsNewBookName)
        Return True
    End Function
    ''' <summary>
    ''' Lays out one section on the output sheet: prepares format ranges, runs the section SQL, then
    ''' writes each row, adding page breaks and page numbers as pages fill or break keys change.
    ''' </summary>
    Public Function MakeData(ByRef oP As CMakeData_Parameter) As Boolean
        Dim iMaxPageNum As Integer
        Dim iCurrentPageNum As Integer
        Dim oTargetSheet As Worksheet = WorkSheet(oP.sSheetName)
        Dim oSrcSheet As Worksheet = WorkSheet(pC_sSrcSheetName)
        Dim oSectionDef As CSectionDef = oP.oSecdef
        Dim oTmpSheet As Worksheet
        Dim oTmpSheetList As New List(Of Worksheet)

        ' Alerts are turned off so that deleting the temporary sheets at the end does not prompt.
        oExcel.Application.DisplayAlerts = False
        Me.oCurentWorksheet = oTargetSheet
        With p_oExcelObj
            .Application.Visible = False
            'セクション定義シート上都度、帳票シートのセルに書式を設定
            If Not Str.IsSP(oSectionDef.sCellFormatPage) Then
                ' Each format range is copied to A1 of its own new temporary sheet. PasteSpecial
                ' leaves the pasted block selected, so Selection returns the copy that is reused
                ' for every row.
                oTmpSheet = MakeTempSheet()
                oTmpSheetList.Add(oTmpSheet)
                oSrcSheet.Range(oSectionDef.sCellFormatPage).Copy()
                oTmpSheet.Select()
                CType(oTmpSheet.Cells(1, 1), Range).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                oSectionDef.oCellFormatPage = Me.Selection
            End If
            If Not Str.IsSP(oSectionDef.sCellFormatLine) Then
                oTmpSheet = MakeTempSheet()
                oTmpSheetList.Add(oTmpSheet)
                ' Column of the line format's first cell; each row's line format is pasted
                ' starting at this column.
                oSectionDef.iCellFormtLineColumn = oSrcSheet.Range(oSectionDef.sCellFormatLine).Column
                oSrcSheet.Range(oSectionDef.sCellFormatLine).Copy()
                oTmpSheet.Select()
                CType(oTmpSheet.Cells(1, 1), Range).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                oSectionDef.oCellFormatLine = Me.Selection
            End If
            If Not Str.IsSP(oSectionDef.sCellFormatCell) Then
                oTmpSheet = MakeTempSheet()
                oTmpSheetList.Add(oTmpSheet)

                oSrcSheet.Range(oSectionDef.sCellFormatCell).Copy()
                oTmpSheet.Select()
                CType(oTmpSheet.Cells(1, 1), Range).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                oSectionDef.oCellFormatCell = Me.Selection
            End If

            ' Per-column formats are prepared the same way; when rows are written, a column's own
            ' format takes priority over the section cell format.
            For Each oColumnDef As CColDef In oP.oColdef
                If Not Str.IsSP(oColumnDef.sCellFormatCell) Then
                    oTmpSheet = MakeTempSheet()
                    oTmpSheetList.Add(oTmpSheet)

                    oSrcSheet.Range(oColumnDef.sCellFormatCell).Copy()
                    oTmpSheet.Select()
                    CType(oTmpSheet.Cells(1, 1), Range).PasteSpecial(XlPasteType.xlPasteAll, XlPasteSpecialOperation.xlPasteSpecialOperationNone)

                    oColumnDef.oCellFromatCell = Me.Selection
                End If
            Next

            ' Pasting selected the temporary sheets, so the target is set again before any cell is
            ' written through Cell.
            Me.oCurentWorksheet = oTargetSheet

            Dim oSql As New CSql(oSectionDef.sSql)
            ' [WHERE] is removed, or replaced by the extra condition prefixed with AND, so when
            ' AddWhere is used the placeholder must follow an existing condition.
            If Str.IsSP(oP.sWhere) Then
                oSql.Val = oSql.Replace("[WHERE]", "").Val
            Else
                oSql.Val = oSql.Replace("[WHERE]", " AND " & oP.sWhere).Val
            End If
            Dim dtDetail As New CDatatable(CStr(oSql), CDatatable.enum_GetSchema.No)
            ' The page count is the pages that the loop below starts: a new one when the lines of a
            ' page are full or the break key changes. 7 rows of 2 lines give 4 pages; 3 rows of key A
            ' and 1 of key B give 3.
            If Not Str.IsSP(oSectionDef.sPageNoLoc) Then oP.lMaxRecCount = dtDetail.Rows.Count
            ' The total is counted only when rows exist and a line limit is set; otherwise
            ' iMaxPageNum stays 0 and [MAXPAGE] is not filled in.
            If oP.lMaxRecCount > 0 And oSectionDef.iPageDetailLines <> -1 Then
                ' iLines starts at the limit, so the first row always opens page 1.
                Dim iLines As Integer = oSectionDef.iPageDetailLines
                Dim sKey As String = Nothing
                For Each oRow As DataRow In dtDetail.Rows
                    If iLines = oSectionDef.iPageDetailLines Or sKey <> GetBreakKey(oRow, oSectionDef.sBreakKeys) Then
                        iMaxPageNum += 1
                        iLines = 0
                        sKey = GetBreakKey(oRow, oSectionDef.sBreakKeys)
                    End If
                    iLines += 1
                Next
            End If

            ' iCurrentPageIndex counts the rows written on the current page, starting at 1;
            ' iCurrentPageNum is the page number.
            Dim iCurrentPageIndex As Integer = 1
            iCurrentPageNum = 1
            ' Page 1's number is written at sPageNoLoc without any shift.
            If Not Str.IsSP(oSectionDef.sPageNoFormat) Then
                Me.oCurentWorksheet.Range(oSectionDef.sPageNoLoc).Value = oSectionDef.GetPageNo(iCurrentPageNum, iMaxPageNum)
            End If

            Dim oNowLoc As CLoc
            ' Without a start expression the section starts at sBaseLoc; otherwise the expression
            ' is evaluated against positions recorded by other sections.
            If Str.IsSP(oSectionDef.sBaseStartLoc) Then
                oNowLoc = New CLoc(oSectionDef.sBaseLoc)
            Else
                oNowLoc = GetBaseStartLoc(oSectionDef.sBaseStartLoc)
            End If

            Dim s As String = ""
            ' Seeding s with the first row's key keeps the first row from breaking. With no break
            ' keys, both sides are "" and only the line limit starts new pages.
            If Not Str.IsSP(oSectionDef.sBreakKeys) AndAlso dtDetail.Rows.Count > 0 Then
                s = GetBreakKey(dtDetail.Rows(0), oSectionDef.sBreakKeys)
            End If

            For Each oRow As DataRow In dtDetail.Rows
                ' And binds tighter than Or: a page breaks when a limit is set and exceeded, or
                ' when the key changes. With a limit of 2, the third row finds index 3 and breaks.
                If (iCurrentPageIndex > oSectionDef.iPageDetailLines) And (oSectionDef.iPageDetailLines <> -1) _
                                                                        Or (s <> GetBreakKey(oRow, oSectionDef.sBreakKeys)) Then
                    '改ページ

                    s = GetBreakKey(oRow, oSectionDef.sBreakKeys)
                    If Not Str.IsSP(oSectionDef.sCellFormatPage) Then
                        ' The whole page block is copied below the previous pages, and writing
                        ' restarts at the base cell one page further down. With height 40 and base
                        ' B5, after page 1 the block lands at row 41 and rows resume at B45.
                        oSectionDef.oCellFormatPage.Copy(Cell(1, iCurrentPageNum * oSectionDef.GetPageHeight + 1))
                        oNowLoc = New CLoc(oSectionDef.sBaseLoc)
                        oNowLoc.Y += iCurrentPageNum * oSectionDef.GetPageHeight()
                        Me.oCurentWorksheet.HPageBreaks.Add(Cell(1, iCurrentPageNum * oSectionDef.GetPageHeight + 1))
                    Else
                        ' Without a page format, the break goes at the current row and writing
                        ' continues from the current position.
                        Me.oCurentWorksheet.HPageBreaks.Add(Cell(1, oNowLoc.Y))
                    End If

                    iCurrentPageNum += 1
                    If Not Str.IsSP(oSectionDef.sPageNoFormat) Then
                        ' Each page's number goes to its own copy of the cell, one page height lower.
                        Dim oPageNoLoc As New CLoc(oSectionDef.sPageNoLoc)
                        ' With sPageNoLoc H2, height 40 and page 3, the number goes to row 2 +
                        ' 2*40 = 82.
                        If Not Str.IsSP(oSectionDef.sCellFormatPage) Then oPageNoLoc.Y += (iCurrentPageNum - 1) * oSectionDef.GetPageHeight()
                        Cell(oPageNoLoc).Value = oSectionDef.GetPageNo(iCurrentPageNum, iMaxPageNum)
                    End If
                    iCurrentPageIndex = 1
                End If
                ' The line format is pasted in full at its source column in the current row,
                ' before the values are written.
                If Not Str.IsSP(oSectionDef.sCellFormatLine) Then
                    oSectionDef.oCellFormatLine.Copy()
                    Cell(oSectionDef.iCellFormtLineColumn, oNowLoc.Y).PasteSpecial()
                End If

                For Each oColumnDef As CColDef In oP.oColdef
                    ' Each column starts from a copy of the row position, so oNowLoc itself does
                    ' not move.
                    Dim oTargetLoc As New CLoc(oNowLoc)
                    ' In OFFSET mode the row's own data gives the offsets; otherwise the fixed
                    ' offset derived from sLoc is used. For example, offset (2,2) from B6 writes
                    ' at D8.
                    If oSectionDef.sInsertDirection = "OFFSET" Then
                        oTargetLoc.X += CInt(oRow(oColumnDef.sOffsetDBColumnNameX))
                        oTargetLoc.Y += CInt(oRow(oColumnDef.sOffsetDBColumnNameY))
                    Else
                        oTargetLoc.X += oColumnDef.oOffsetLoc.X
                        oTargetLoc.Y += oColumnDef.oOffsetLoc.Y
                    End If
                    ' Only formats are pasted, so values in the format range don't land in the
                    ' cell.
                    If Not Str.IsSP(oColumnDef.sCellFormatCell) Then
                        oColumnDef.oCellFromatCell.Copy()
                        Cell(oTargetLoc).PasteSpecial(XlPasteType.xlPasteFormats)
                    Else
                        If Not Str.IsSP(oSectionDef.sCellFormatCell) Then
                            oSectionDef.oCellFormatCell.Copy()
                            Cell(oTargetLoc).PasteSpecial(XlPasteType.xlPasteFormats)
                        End If
                    End If
                    ' Columns without a DB name get only formatting; otherwise the value is
                    ' written as text through ToString.
                    If Not Str.IsSP(oColumnDef.sDBColumnName) Then
                        Cell(oTargetLoc).Value = oRow(oColumnDef.sDBColumnName).ToString
                    End If
                Next
                ' A copy of the row's start position is stored, so later moves of oNowLoc do not
                ' change it.
                If Me.oSectionCurrentLoc.ContainsKey(oSectionDef.sSectionName) Then
                    oSectionCurrentLoc(oSectionDef.sSectionName) = New CLoc(oNowLoc)
                Else
                    oSectionCurrentLoc.Add(oSectionDef.sSectionName, New CLoc(oNowLoc))
                End If

                ' OFFSET and other values do not advance, so every row starts at the same position
                ' and its offsets place it.
                If oSectionDef.sInsertDirection = "LAND" Then
                    oNowLoc.X += 1
                ElseIf oSectionDef.sInsertDirection = "PORT" Then
                    oNowLoc.Y += 1
                End If
                iCurrentPageIndex += 1
            Next
            dtDetail = Nothing

        End With

        ' Temporary sheets are deleted only after all rows are written, because the format ranges
        ' used above live on them.
        For Each oTmpSheet In oTmpSheetList
            oTmpSheet.Delete()
        Next
        oExcel.Application.DisplayAlerts = True
        Return True
    End Function
    Private Function MakeNewSheet(wsSheetName As String) As Worksheet
        With oExcel.Sheets
            MakeNewSheet = .Add(, GetLastSheet)
            MakeNewSheet.Name = wsSheetName
        End With
    End Function
    Private Function MakeTempSheet() As Worksheet
        With oExcel.Sheets
            ' Temporary sheets go after the last sheet, so existing sheet positions are unchanged.
            Return .Add(, GetLastSheet)
        End With
    End Function

    Private Function Cell(ByRef oSrc As Object) As Range
        ' Casts an untyped interop object to Range.
        Return CType(oSrc, Range)
    End Function

    Private Function Cell(x As Integer, y As Integer) As Range
        ' Cells takes the row first, so x is the column and y is the row on the current sheet.
        Return CType(oCurentWorksheet.Cells(y, x), Range)
    End Function
    Private Function Cell(woLoc As CLoc) As Range
        Return Cell(woLoc.X, woLoc.Y)
    End Function

    Public Function Print(wsBookName As String, Optional wsSheetName As String = "") As Boolean REM ブック内のシートをすべて印刷する
        ' Prints one named sheet, or every visible sheet, and closes through Finally; on an error
        ' it reports it and the function returns False.
        Try
            Me.OpenWorkBook(wsBookName)
            If Not Str.IsSP(wsSheetName) Then
                Me.p_oExcelWb.Worksheets(wsSheetName).PrintOut()
                Return True
            End If
            Dim oSheet As Worksheet

            For Each oSheet In Me.oExcel.Sheets
                ' Hidden and very hidden sheets, such as those hidden by FormatSlit, are skipped.
                If oSheet.Visible = XlSheetVisibility.xlSheetVisible Then
                    oSheet.PrintOut()
                End If
            Next
            Return True

        Catch ex As Exception
            Errors(ex)
        Finally
            Me.Close()
        End Try

    End Function

    Public Function Selection() As Microsoft.Office.Interop.Excel.Range
        ' After PasteSpecial the application's selection is the pasted block; MakeData relies on
        ' this.
        Return oExcel.Selection
    End Function
    ''' <summary>
    ''' Evaluates a start-position expression into a CLoc. The expression is made of terms joined by
    ''' + and -, where [name] is a section's recorded position and RnCm is a row and column pair.
    ''' </summary>
    Public Class CParseCellCalc
        Dim oExcel As CExcel
        Public Function Parse(wsSrc As String) As CLoc
            Return ParseExper(wsSrc)
        End Function
        Private Function ParseExper(sSrc As String) As CLoc REM 加算式解析
            Dim lMark, lEnd As Integer
            lEnd = 1
            Dim sRight As String
            Dim oResult As CLoc
            ' The first term is parsed from the whole text, then each operator adds or subtracts
            ' the term after it: "[HEAD]+R1C0" gives HEAD's position plus X 0, Y 1.
            oResult = ParseFact(sSrc)
            Do While Str.Regexp(sSrc, "[+-]", lEnd)
                ' The next operator from lEnd on, whichever of the two comes first.
                lMark = InStr(lEnd, sSrc, "+")
                If lMark > 0 AndAlso (InStr(lEnd, sSrc, "-") = 0 OrElse lMark < InStr(lEnd, sSrc, "-")) Then
                    ' ParseFact looks at the start of sRight, and the R form takes the first R and
                    ' C numbers it finds, so the rest of the text is left to later passes.
                    sRight = Str.Mid(sSrc, lMark + 1, -1)
                    ' The CLoc operators return new objects, so the position stored in
                    ' oSectionCurrentLoc is not altered.
                    oResult += Me.ParseFact(sRight)
                ElseIf InStr(lEnd, sSrc, "-") > 0 Then
                    lMark = InStr(lEnd, sSrc, "-")
                    sRight = Str.Mid(sSrc, lMark + 1, -1)
                    oResult -= Me.ParseFact(sRight)
                End If
                ' Searching resumes after the operator just used.
                lEnd = lMark + 1
            Loop
            Return oResult
        End Function
        Private Function ParseFact(sSrc As String) As CLoc REM 要素解析
            Dim oResult As New CLoc
            ' Terms that start with neither [ nor R evaluate to (0, 0).
            If Left(sSrc, 1) = "[" Then
                Dim sword As String
                ' The bracketed name is cut out and its brackets stripped, so "[HEAD]" gives
                ' "HEAD"; that section must already have a recorded position.
                sword = Str.GetRegExp(sSrc, "\[.*\]")
                sword = Str.Mid(sword, 2, -1)
                sword = Str.Left(sword, Str.Len(sword) - 1)
                oResult = oExcel.oSectionCurrentLoc(sword)
            ElseIf Left(sSrc, 1) = "R" Then
                oResult.SetR1C1(sSrc)
            End If
            Return oResult
        End Function
        Public Sub New(woExcel As CExcel)
            oExcel = woExcel
        End Sub
    End Class
    ''' <summary>
    ''' A column X and row Y pair, with copy constructors and component-wise add and subtract.
    ''' </summary>
    Public Class CLoc
        Public X As Integer = 0
        Public Y As Integer = 0
        Public Sub New()

        End Sub
        Public Sub New(wX As Integer, wY As Integer)
            Me.X = wX
            Me.Y = wY
        End Sub
        Public Sub New(wX As String, wY As Integer)
            Me.New(GetXLoc(wX), wY)

        End Sub
        Public Sub New(sA1 As String)
            Dim i, i2 As Integer
            Dim iPos As Integer
            ' Splits A1 text at its first digit: "C5" gives X = 3 from "C" and Y = 5 from the
            ' rest.
            For i = 1 To sA1.Length
                If Integer.TryParse(Str.Mid(sA1, i, 1), i2) Then
                    iPos = i
                    Exit For
                End If
            Next
            X = CExcel.GetXLoc(Str.Left(sA1, iPos - 1))
            Y = Str.Mid(sA1, iPos, -1).GetInt
        End Sub
        Public Sub New(woLoc As CLoc)
            Me.New(woLoc.X, woLoc.Y)
        End Sub
        Public Sub SetR1C1(sSrc As String) REM RxCy形式の座標設定
            Dim X2, Y2 As String
            ' Both parts are required: "R3C2" sets Y to 3 and X to 2, while text missing either
            ' part leaves (0, 0).
            X = 0
            Y = 0
            Y2 = Str.GetRegExp(sSrc, "R[0-9]+")
            If Str.IsSP(Y2) Then Exit Sub
            Y = Integer.Parse(Mid(Y2, 2))

            X2 = Str.GetRegExp(sSrc, "C[0-9]+")
            If Str.IsSP(X2) Then
                X = 0
                Y = 0
                Exit Sub
            End If
            X = Integer.Parse(Mid(X2, 2))

        End Sub
        Public Shared Operator +(oLeft As CLoc, oRight As CLoc) As CLoc
            Dim oResult As New CLoc()
            oResult.X = oLeft.X + oRight.X
            oResult.Y = oLeft.Y + oRight.Y
            Return oResult
        End Operator
        Public Shared Operator -(oLeft As CLoc, oRight As CLoc) As CLoc
            Dim oResult As New CLoc()
            oResult.X = oLeft.X - oRight.X
            oResult.Y = oLeft.Y - oRight.Y
            Return oResult
        End Operator

    End Class
    Private Function GetBreakKey(oRow As DataRow, wKeys As String) As String REM 配列のキー項目を取得する
        ' Joins the text of the listed fields in list order through Str.Add. With no keys the
        ' result is "", which is the same for every row, so no key breaks happen.
        If Str.IsSP(wKeys) Then Return ""
        Dim wk As New Str(wKeys)
        Dim ss As String() = wk.Split(",")

        Dim rs As New Str
        For Each sw As String In ss
            rs.Add(oRow(sw).ToString)
        Next

        Return rs
    End Function
    Private Function ParseBaseStartLoc() As String REM 差分基準セル位置を解析し返す
        Dim i1, i2, i3 As Integer
        i1 = 0 : i2 = 0 : i3 = 0
        Dim sValue As String = ""
        Dim sResult As String = ""
        If InStr(sValue, "+") > 0 Then
            i1 = InStr(sValue, "+")
        End If
        If InStr(sValue, "-") > 0 Then
            i2 = InStr(sValue, "-")
        End If
        i3 = i1
        If i3 > i2 Then i3 = i2
        If i3 <> 0 Then
            Dim sLoc As String = Str.Left(sValue, i3 - 1)
        End If
        Return sResult
    End Function
    Private Function GetBaseStartLoc(wsBaseStartLoc As String) As CLoc REM 座標計算式を解析し返す
        ' The parser gets this instance so that [name] terms can read oSectionCurrentLoc.
        Dim oParseCellCalc As New CParseCellCalc(Me)
        Return oParseCellCalc.Parse(wsBaseStartLoc)
    End Function
End Class
