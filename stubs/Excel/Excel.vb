' Stand-in for Excel (the host program, reached through COM as "Excel.Application") and its interop
' types: only the members CExcel calls. CreateObject finds it through its ProgId. The workbook work is
' handed on to ClosedXML: real .xlsx files are opened, edited and saved. What only Excel itself can
' do stays plain here and says so: Run (VBA macros) and PrintOut (printing) do nothing, and a
' workbook Password is kept but the file is not encrypted.
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Public Enum XlSaveAsAccessMode
    xlNoChange = 1
End Enum
Public Enum XlSheetVisibility
    xlSheetVisible = -1
    xlSheetHidden = 0
    xlSheetVeryHidden = 2
End Enum
Public Enum XlPasteType
    xlPasteAll = -4104
    xlPasteFormats = -4122
End Enum
Public Enum XlPasteSpecialOperation
    xlPasteSpecialOperationNone = -4142
End Enum

<ProgId("Excel.Application")>
Public Class Application
    Public ReadOnly Property Application As Application
        Get
            Return Me
        End Get
    End Property
    ''' <summary>Folder of the Excel program: there is none here, so the program's own folder.</summary>
    Public ReadOnly Property Path As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean = True
    Public ReadOnly Property Workbooks As Workbooks
    Public Property ActiveWorkbook As Workbook
    ''' <summary>The range last copied, waiting for PasteSpecial.</summary>
    Friend Property oClipboard As Range
    Public Property Selection As Range

    Public Sub New()
        Workbooks = New Workbooks(Me)
    End Sub
    Public ReadOnly Property Sheets As Sheets
        Get
            Return ActiveWorkbook.Sheets
        End Get
    End Property
    Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
        Get
            Return ActiveWorkbook.Sheets(Index)
        End Get
    End Property
    ''' <summary>A range of the active sheet.</summary>
    Public ReadOnly Property Range(ByVal Cell1 As String) As Range
        Get
            Return ActiveWorkbook.ActiveSheet.Range(Cell1)
        End Get
    End Property
    ''' <summary>Runs a VBA macro: there is no VBA here, so nothing is run.</summary>
    Public Function Run(ByVal Macro As Object, ByVal ParamArray Args() As Object) As Object
        Return Nothing
    End Function
    Public Sub Quit()
        For Each oBook As Workbook In Workbooks.ToList()
            oBook.Close(False)
        Next
    End Sub
End Class

Public Class Workbooks
    Inherits List(Of Workbook)
    Private ReadOnly p_oApp As Application
    Friend Sub New(ByVal oApp As Application)
        p_oApp = oApp
    End Sub
    Public Function Open(ByVal Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing) As Workbook
        Dim oBook As New Workbook(p_oApp, New XLWorkbook(Filename), Filename)
        Add(oBook)
        p_oApp.ActiveWorkbook = oBook
        Return oBook
    End Function
End Class

Public Class Workbook
    Friend ReadOnly oApp As Application
    Friend ReadOnly oXL As XLWorkbook
    Private ReadOnly p_sFile As String
    Public ReadOnly Property Sheets As Sheets
    Friend Property ActiveSheet As Worksheet
    ''' <summary>Kept only: ClosedXML cannot encrypt a file.</summary>
    Public Property Password As String

    Friend Sub New(ByVal wApp As Application, ByVal wXL As XLWorkbook, ByVal wsFile As String)
        oApp = wApp
        oXL = wXL
        p_sFile = wsFile
        Sheets = New Sheets(Me)
        ActiveSheet = Sheets(1)
    End Sub
    Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
        Get
            Return Sheets(Index)
        End Get
    End Property
    Public Sub Close(Optional SaveChanges As Object = Nothing)
        If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
        oXL.Dispose()
        oApp.Workbooks.Remove(Me)
        If oApp.ActiveWorkbook Is Me Then oApp.ActiveWorkbook = Nothing
    End Sub
    Public Sub Save()
        oXL.SaveAs(p_sFile)
    End Sub
    Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
        If Password IsNot Nothing AndAlso CStr(Password) <> "" Then Me.Password = CStr(Password)
        oXL.SaveAs(CStr(Filename))
    End Sub
    Public Sub Protect(Optional Password As Object = Nothing)
        oXL.Protect(True, False, CStr(Password))
    End Sub
    Public Sub Unprotect(Optional Password As Object = Nothing)
        oXL.Unprotect(CStr(Password))
    End Sub
    ''' <summary>Prints the book: there is no printer here, so nothing is printed.</summary>
    Public Sub PrintOut()
    End Sub
End Class

Public Class Sheets
    Implements IEnumerable
    Private ReadOnly p_oBook As Workbook
    Private ReadOnly p_oWrap As New Dictionary(Of IXLWorksheet, Worksheet)
    Friend Sub New(ByVal oBook As Workbook)
        p_oBook = oBook
    End Sub
    ''' <summary>The one wrapper of a ClosedXML sheet, so the same sheet is always the same object.</summary>
    Friend Function Wrap(ByVal oXL As IXLWorksheet) As Worksheet
        If oXL Is Nothing Then Return Nothing
        If Not p_oWrap.ContainsKey(oXL) Then p_oWrap(oXL) = New Worksheet(p_oBook, oXL)
        Return p_oWrap(oXL)
    End Function
    Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
        Get
            If TypeOf Index Is String Then Return Wrap(p_oBook.oXL.Worksheet(CStr(Index)))
            Return Wrap(p_oBook.oXL.Worksheet(CInt(Index)))
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return p_oBook.oXL.Worksheets.Count
        End Get
    End Property
    ''' <summary>A new sheet after the given one (or first), named as Excel names it: SheetN.</summary>
    Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
        Dim iPos As Integer = If(After Is Nothing, 1, CType(After, Worksheet).oXL.Position + 1)
        Dim i As Integer = Count + 1
        Do While p_oBook.oXL.Worksheets.Contains("Sheet" & i)
            i += 1
        Loop
        Return Wrap(p_oBook.oXL.Worksheets.Add("Sheet" & i, iPos))
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return p_oBook.oXL.Worksheets.Select(Function(o) Wrap(o)).ToList().GetEnumerator()
    End Function
End Class

Public Class Worksheet
    Private ReadOnly p_oBook As Workbook
    Friend ReadOnly oXL As IXLWorksheet
    Friend Sub New(ByVal oBook As Workbook, ByVal wXL As IXLWorksheet)
        p_oBook = oBook
        oXL = wXL
    End Sub
    Public Property Name As String
        Get
            Return oXL.Name
        End Get
        Set(value As String)
            oXL.Name = value
        End Set
    End Property
    Public Property Visible As XlSheetVisibility
        Get
            Select Case oXL.Visibility
                Case XLWorksheetVisibility.Hidden : Return XlSheetVisibility.xlSheetHidden
                Case XLWorksheetVisibility.VeryHidden : Return XlSheetVisibility.xlSheetVeryHidden
            End Select
            Return XlSheetVisibility.xlSheetVisible
        End Get
        Set(value As XlSheetVisibility)
            Select Case value
                Case XlSheetVisibility.xlSheetHidden : oXL.Visibility = XLWorksheetVisibility.Hidden
                Case XlSheetVisibility.xlSheetVeryHidden : oXL.Visibility = XLWorksheetVisibility.VeryHidden
                Case Else : oXL.Visibility = XLWorksheetVisibility.Visible
            End Select
        End Set
    End Property
    Public ReadOnly Property HPageBreaks As New HPageBreaks(Me)
    Public ReadOnly Property [Next] As Worksheet
        Get
            If oXL.Position >= p_oBook.Sheets.Count Then Return Nothing
            Return p_oBook.Sheets(oXL.Position + 1)
        End Get
    End Property
    Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
        Get
            Return New Range(p_oBook.oApp, oXL.Cell(RowIndex, ColumnIndex).AsRange())
        End Get
    End Property
    Public ReadOnly Property Range(ByVal Cell1 As String) As Range
        Get
            Return New Range(p_oBook.oApp, oXL.Range(Cell1))
        End Get
    End Property
    ''' <summary>A copy after the given sheet (or before), named as Excel names it: "name (2)".</summary>
    Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        Dim iPos As Integer = If(After Is Nothing, CType(Before, Worksheet).oXL.Position, CType(After, Worksheet).oXL.Position + 1)
        Dim i As Integer = 2
        Do While p_oBook.oXL.Worksheets.Contains(Name & " (" & i & ")")
            i += 1
        Loop
        oXL.CopyTo(Name & " (" & i & ")", iPos)
    End Sub
    Public Sub Activate()
        p_oBook.ActiveSheet = Me
    End Sub
    Public Sub [Select]()
        Activate()
    End Sub
    Public Sub Delete()
        If p_oBook.ActiveSheet Is Me Then p_oBook.ActiveSheet = p_oBook.Sheets(1)
        oXL.Delete()
    End Sub
    Public Sub Protect(Optional Password As Object = Nothing)
        oXL.Protect(CStr(Password))
    End Sub
    Public Sub Unprotect(Optional Password As Object = Nothing)
        oXL.Unprotect(CStr(Password))
    End Sub
    ''' <summary>Prints the sheet: there is no printer here, so nothing is printed.</summary>
    Public Sub PrintOut()
    End Sub
End Class

Public Class HPageBreaks
    Private ReadOnly p_oSheet As Worksheet
    Friend Sub New(ByVal oSheet As Worksheet)
        p_oSheet = oSheet
    End Sub
    ''' <summary>A break above the row of the given cell.</summary>
    Public Function Add(ByVal Before As Object) As Object
        p_oSheet.oXL.PageSetup.AddHorizontalPageBreak(CType(Before, Range).Row - 1)
        Return Before
    End Function
End Class

Public Class Range
    Private ReadOnly p_oApp As Application
    Friend ReadOnly oXL As IXLRange
    Friend Sub New(ByVal oApp As Application, ByVal wXL As IXLRange)
        p_oApp = oApp
        oXL = wXL
    End Sub
    Public ReadOnly Property Row As Integer
        Get
            Return oXL.RangeAddress.FirstAddress.RowNumber
        End Get
    End Property
    Public ReadOnly Property Column As Integer
        Get
            Return oXL.RangeAddress.FirstAddress.ColumnNumber
        End Get
    End Property
    Public ReadOnly Property Rows As Range
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return oXL.RowCount()
        End Get
    End Property
    ''' <summary>The value of the first cell; text is kept as text.</summary>
    Public Property Value As Object
        Get
            Return oXL.FirstCell().Value
        End Get
        Set(value As Object)
            If TypeOf value Is String Then
                oXL.FirstCell().SetValue(CStr(value))
            Else
                oXL.FirstCell().Value = value
            End If
        End Set
    End Property
    ''' <summary>Without a destination the range waits for PasteSpecial; with one it is copied there.</summary>
    Public Sub Copy(Optional Destination As Object = Nothing)
        If Destination Is Nothing Then
            p_oApp.oClipboard = Me
        Else
            oXL.CopyTo(CType(Destination, Range).oXL.FirstCell())
        End If
    End Sub
    ''' <summary>Pastes the copied range here: all of it, or its formats only. The pasted area is selected.</summary>
    Public Sub PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone)
        Dim oSrc As IXLRange = p_oApp.oClipboard.oXL
        Dim oTop As IXLCell = oXL.FirstCell()
        If Paste = XlPasteType.xlPasteFormats Then
            For Each oCell As IXLCell In oSrc.Cells()
                Dim oAddr = oCell.Address
                oTop.CellBelow(oAddr.RowNumber - oSrc.RangeAddress.FirstAddress.RowNumber) _
                    .CellRight(oAddr.ColumnNumber - oSrc.RangeAddress.FirstAddress.ColumnNumber).Style = oCell.Style
            Next
            p_oApp.Selection = New Range(p_oApp, oTop.Worksheet.Range(oTop, oTop.CellBelow(oSrc.RowCount() - 1).CellRight(oSrc.ColumnCount() - 1)))
        Else
            p_oApp.Selection = New Range(p_oApp, oSrc.CopyTo(oTop))
        End If
    End Sub
    Public Sub [Select]()
        p_oApp.Selection = Me
    End Sub
End Class
