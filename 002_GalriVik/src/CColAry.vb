''' <summary>
''' Extends a column to an array of controls and a growable array of string buffers, with one slot
''' per index, so one column can hold several values. The index-taking methods copy values between a
''' chosen buffer slot, a chosen control in the CCtlAry and the database column object. The
''' inherited single-value members keep working against the first control. getColUpdateSQL builds
''' the name=value fragment from a single buffer slot.
''' </summary>
Public Class CColAry
    Inherits CCol
    Public Property oCtl() As CCtlAry
        Get
            Return p_oCtl
        End Get
        Set(ByVal value As CCtlAry)
            p_oCtl = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from the base class's own control field; the shadowing oCtl property reads and
    ''' writes this one.
    ''' </summary>
    Private p_oCtl As CCtlAry
    Public Sub New(ByVal wi_eColType As IDB.enum_DBColType, ByVal wi_sName As String, ByVal wi_iID As Integer, ByVal wi_oCtl As CCtlAry, ByVal wi_sDBColName As String, Optional ByVal weDBAttribute As enum_DBAttribute = enum_DBAttribute.DBUpdateable)
        MyBase.New(wi_eColType, wi_sName, wi_iID, Nothing, wi_sDBColName, weDBAttribute)
        oCtl = wi_oCtl
        If Not IsNothing(wi_oCtl) Then
            ' The base class sees only the first control, so inherited members such as sVal act on
            ' index 0.
            MyBase.oCtl = wi_oCtl(0)
        End If
        ' The buffer starts with a single slot holding Nothing.
        ReDim p_sBuffer(0)
    End Sub

    Enum enum_redimPreseve
        Preserve
        Clear
    End Enum

    Default Public Property sCtlVal(ByVal iIndex As Integer) As String
        Get
            Return oCtl(iIndex).sBufferValue
        End Get
        Set(ByVal value As String)
            oCtl(iIndex).sBufferValue = value
        End Set
    End Property

    Private p_sBuffer() As String

    Public Property sBuffer() As String()
        Get
            Return p_sBuffer
        End Get
        Set(ByVal value As String())
            p_sBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Writing past the end grows the buffer with ReDim Preserve. For example, with 3 slots,
    ''' writing index 5 enlarges it to 6 slots and leaves indices 3 and 4 as Nothing. Reading past
    ''' the end is not guarded and raises an index error.
    ''' </summary>
    Public Property sBufferVal(ByVal iBuffIndex As Integer) As String
        Get
            Return p_sBuffer(iBuffIndex)
        End Get
        Set(ByVal value As String)
            If p_sBuffer.Length - 1 < iBuffIndex Then
                ReDim Preserve p_sBuffer(iBuffIndex)
            End If
            p_sBuffer(iBuffIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reports locked when the control is disabled, and False when the slot is empty or
    ''' is not an IBaseCtl. The setter clears the control's own Lock flag if it implements
    ''' IBaseCtl_Lock, then expresses the lock through Enabled.
    ''' </summary>
    Public Shadows Property Lock(ByVal iCtlIndex As Integer) As Boolean
        Get
            If IsNothing(oCtl(iCtlIndex)) Then Return False
            If TypeOf (oCtl(iCtlIndex)) Is IBaseCtl Then
                Return Not oCtl(iCtlIndex).Enabled
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If IsNothing(oCtl) Then Exit Property
            If TypeOf (oCtl(iCtlIndex)) Is IBaseCtl_Lock Then
                CType(oCtl(iCtlIndex), IBaseCtl_Lock).Lock = False
            End If
            If TypeOf (oCtl(iCtlIndex)) Is IBaseCtl Then
                oCtl(iCtlIndex).Enabled = Not value
            End If
        End Set
    End Property

    Public Sub setBufferFromDB(ByVal iBuffIndex As Integer)
        If Str.IsSP(sDBColName) Then Exit Sub
        If IsNothing(oDB) Then oDB = CApp.Cols(sDBColName)
        ' Goes through sBufferVal, so a slot beyond the current end is created.
        sBufferVal(iBuffIndex) = oDB.getBufferVal
    End Sub

    Public Sub setCtlFromBuffer(ByVal iCtlIndex As Integer, ByVal iBuffIndex As Integer)
        If IsNothing(oCtl) Then Exit Sub
        p_oCtl(iCtlIndex).sBufferValue = sBufferVal(iBuffIndex)
    End Sub

    Public Sub setBufferFromCtl(ByVal iCtlIndex As Integer, ByVal iBufferIndex As Integer)
        If IsNothing(oCtl) Then Exit Sub
        sBufferVal(iBufferIndex) = p_oCtl(iCtlIndex).sBufferValue
    End Sub

    ''' <summary>
    ''' Uses the same formatting as the base method, but takes the value from buffer slot iBIndex
    ''' rather than the control. The buffer must therefore be filled first through setBufferFromCtl
    ''' or setBufferFromDB.
    ''' </summary>
    Public Function getColUpdateSQL(ByVal iBIndex As Integer) As Str
        Dim n As Num
        Dim s As New Str
        If Me.eColType = IDB.enum_DBColType.Number Then
            n = New Num(New Str(sBufferVal(iBIndex)).S2Dbl)
            s.Add(sDBColName & "=" & n.setDBNumNull)
        ElseIf Me.eColType = IDB.enum_DBColType.Str Then
            s.Add(sDBColName & "=" & New Str(sBufferVal(iBIndex)).setDBStr)
        ElseIf Me.eColType = IDB.enum_DBColType.Date_enum Then
            s.Add(sDBColName & "=" & New Str(sBufferVal(iBIndex)).setDBStr)
        Else
        End If
        Return s
    End Function

    ''' <summary>
    ''' iCnt is the new upper bound, so RedimBuff(4) yields 5 slots. Existing values are kept, and a
    ''' smaller iCnt drops the trailing slots.
    ''' </summary>
    Public Sub RedimBuff(ByVal iCnt As Integer)
        ReDim Preserve p_sBuffer(iCnt)
    End Sub
    ''' <summary>
    ''' Only resets the buffer to one slot; the controls and the base value are left untouched
    ''' because the base Clear is not called.
    ''' </summary>
    Public Overrides Sub Clear()
        ReDim p_sBuffer(0)
    End Sub

End Class
