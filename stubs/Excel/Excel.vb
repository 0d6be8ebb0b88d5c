' Stand-in for Excel (the host program, reached through COM as "Excel.Application") and its interop
' types: only the members CExcel calls. It is found by CreateObject through its ProgId. It keeps no
' workbook yet: each member is a plain no-op that lets CExcel's code run.
Imports System.Runtime.InteropServices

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
    Public Property Path As String = ""
    Public Property Visible As Boolean
    Public Property DisplayAlerts As Boolean = True
    Public ReadOnly Property Workbooks As New Workbooks(Me)
    Public Property ActiveWorkbook As Workbook
    Public ReadOnly Property Sheets As Sheets
        Get
            Return ActiveWorkbook.Sheets
        End Get
    End Property
    Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
        Get
            Return ActiveWorkbook.Worksheets(Index)
        End Get
    End Property
    Public ReadOnly Property Range(ByVal Cell1 As String) As Range
        Get
            Return Selection
        End Get
    End Property
    Public Property Selection As Range
    ''' <summary>Runs a VBA macro: there is no VBA here, so nothing is run.</summary>
    Public Function Run(ByVal Macro As Object, ByVal ParamArray Args() As Object) As Object
        Return Nothing
    End Function
    Public Sub Quit()
    End Sub
End Class

Public Class Workbooks
    Private ReadOnly p_oApp As Application
    Private ReadOnly p_oBooks As New List(Of Workbook)
    Friend Sub New(ByVal oApp As Application)
        p_oApp = oApp
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return p_oBooks.Count
        End Get
    End Property
    Public Function Open(ByVal Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing) As Workbook
        Dim oBook As New Workbook(p_oApp)
        p_oBooks.Add(oBook)
        p_oApp.ActiveWorkbook = oBook
        Return oBook
    End Function
End Class

Public Class Workbook
    Private ReadOnly p_oApp As Application
    Friend Sub New(ByVal oApp As Application)
        p_oApp = oApp
        Sheets = New Sheets(Me)
    End Sub
    Public ReadOnly Property Sheets As Sheets
    Public ReadOnly Property Worksheets(ByVal Index As Object) As Worksheet
        Get
            Return Sheets(Index)
        End Get
    End Property
    Public Property Password As String
    Public Sub Close(Optional SaveChanges As Object = Nothing)
    End Sub
    Public Sub Save()
    End Sub
    Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing, Optional Local As Object = Nothing)
    End Sub
    Public Sub Protect(Optional Password As Object = Nothing)
    End Sub
    Public Sub Unprotect(Optional Password As Object = Nothing)
    End Sub
    ''' <summary>Prints the book: there is no printer here, so nothing is printed.</summary>
    Public Sub PrintOut()
    End Sub
End Class

Public Class Sheets
    Implements IEnumerable
    Private ReadOnly p_oBook As Workbook
    Private ReadOnly p_oList As New List(Of Worksheet)
    Friend Sub New(ByVal oBook As Workbook)
        p_oBook = oBook
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
        Get
            If TypeOf Index Is String Then Return p_oList.Find(Function(o) o.Name = CStr(Index))
            Return p_oList(CInt(Index) - 1)
        End Get
    End Property
    Public ReadOnly Property Count As Integer
        Get
            Return p_oList.Count
        End Get
    End Property
    Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
        Dim oSheet As New Worksheet(Me)
        p_oList.Insert(If(After Is Nothing, 0, p_oList.IndexOf(CType(After, Worksheet)) + 1), oSheet)
        Return oSheet
    End Function
    Friend Function NextOf(ByVal oSheet As Worksheet) As Worksheet
        Dim i As Integer = p_oList.IndexOf(oSheet) + 1
        Return If(i < p_oList.Count, p_oList(i), Nothing)
    End Function
    Friend Sub Remove(ByVal oSheet As Worksheet)
        p_oList.Remove(oSheet)
    End Sub
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return p_oList.ToList().GetEnumerator()
    End Function
End Class

Public Class Worksheet
    Private ReadOnly p_oSheets As Sheets
    Friend Sub New(ByVal oSheets As Sheets)
        p_oSheets = oSheets
    End Sub
    Public Property Name As String = ""
    Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
    Public ReadOnly Property HPageBreaks As New HPageBreaks
    Public ReadOnly Property [Next] As Worksheet
        Get
            Return p_oSheets.NextOf(Me)
        End Get
    End Property
    Public ReadOnly Property Cells(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Range
        Get
            Return New Range(Me, RowIndex, ColumnIndex)
        End Get
    End Property
    Public ReadOnly Property Range(ByVal Cell1 As String) As Range
        Get
            Return New Range(Me, 1, 1)
        End Get
    End Property
    Public Sub Copy(Optional Before As Object = Nothing, Optional After As Object = Nothing)
        p_oSheets.Add(Before, After).Name = Name
    End Sub
    Public Sub Activate()
    End Sub
    Public Sub [Select]()
    End Sub
    Public Sub Delete()
        p_oSheets.Remove(Me)
    End Sub
    Public Sub Protect(Optional Password As Object = Nothing)
    End Sub
    Public Sub Unprotect(Optional Password As Object = Nothing)
    End Sub
    ''' <summary>Prints the sheet: there is no printer here, so nothing is printed.</summary>
    Public Sub PrintOut()
    End Sub
End Class

Public Class HPageBreaks
    Public Function Add(ByVal Before As Object) As Object
        Return Before
    End Function
End Class

Public Class Range
    Private ReadOnly p_oSheet As Worksheet
    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Column As Integer
    Friend Sub New(ByVal oSheet As Worksheet, ByVal iRow As Integer, ByVal iCol As Integer)
        p_oSheet = oSheet
        Row = iRow
        Column = iCol
    End Sub
    Public Property Value As Object
    Public ReadOnly Property Rows As Range
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property Count As Integer = 1
    Public Sub Copy(Optional Destination As Object = Nothing)
    End Sub
    Public Sub PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone)
    End Sub
    Public Sub [Select]()
    End Sub
End Class
