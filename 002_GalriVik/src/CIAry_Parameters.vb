' Collects the setup for a CIAry grid: a list of per-column entries plus line limits, margins and
' input, delete, title, update and table settings. Each Add call builds one column entry and
' appends it to oCtls, so the list keeps call order.
Imports System.Windows.Forms

Public Class CIAry_ColCtlParm
    ''' <summary>
    ''' Stays -1 unless set directly; Add always overwrites it with the caller's enum ID.
    ''' </summary>
    Public iEnumID As Integer = -1
    Public sColName As String

    Public oTitleLabel As CLabel
    Public oBodyCtl As Control
    Public sDBColName As String
    Public eFixedCol As CIAry.enum_FixedCol = CIAry.enum_FixedCol.No   ' 插入時に固定にしたいカラム

    Public eDBAttribute As CCol.enum_DBAttribute

End Class

Public Class CIAry_Parameters
    Public oCtls As New List(Of CIAry_ColCtlParm)
    ''' <summary>
    ''' Integer.MaxValue is the default, so the line count is unbounded unless a caller lowers it.
    ''' </summary>
    Public iMaxLLines As Integer = Integer.MaxValue
    Public iLineMargin As Integer = 1

    Public eInputMode As CIAry.enum_InputMode = CIAry.enum_InputMode.ReadOnly_enum
    Public eDeleteMode As CBufferAry.enum_DelteMode = CBufferAry.enum_DelteMode.DeleteMark
    Public eColEnum As System.Type
    Public eMakeRowTitle As CIAry.enum_MakeRowTitle = CIAry.enum_MakeRowTitle.Yes
    Public eUpdateMode As CIForm.enum_UpdateMode = CIForm.enum_UpdateMode.Manual

    Public sUpdateTableName As String
    Public bUseTitleLableSizeChange As Boolean = True
    Public Sub Add(ByVal wiEnumID As Integer, _
                   Optional ByVal woTitleLabel As CLabel = Nothing, _
                   Optional ByVal woBodyCtl As Control = Nothing, _
                   Optional ByVal wsDBColName As String = "", _
                   Optional ByVal weDBAttribute As CCol.enum_DBAttribute = CCol.enum_DBAttribute.DBUpdateable)
        Dim oNew As New CIAry_ColCtlParm
        oNew.iEnumID = wiEnumID
        oNew.oTitleLabel = woTitleLabel
        oNew.oBodyCtl = woBodyCtl
        oNew.sDBColName = wsDBColName
        oNew.eDBAttribute = weDBAttribute
        ' Duplicate enum IDs are not checked, so calling Add twice with one ID yields two entries.
        Me.oCtls.Add(oNew)
    End Sub
    ''' <summary>
    ''' For DB-only columns: no title label or body control, and the attribute is always
    ''' DBUpdateable.
    ''' </summary>
    Public Sub Add(ByVal wiEnumID As Integer, ByVal wsDBColName As String)
        Me.Add(wiEnumID, Nothing, Nothing, wsDBColName, CCol.enum_DBAttribute.DBUpdateable)
    End Sub
End Class
