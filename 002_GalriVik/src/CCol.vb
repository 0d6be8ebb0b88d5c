''' <summary>
''' Binds one logical column, identified by a name and a numeric ID, to an optional input control
''' and an optional database column, and keeps a string value that moves between them. The control
''' is treated as the live source: reading sVal first copies the control's value into the buffer,
''' and writing sVal pushes the value back into the control. Database behaviour depends on
''' eDBAttribute, and the eDBUpdateable and eDBPrimarykey properties read and write it as yes/no
''' views. getColUpdateSQL turns the current value into a name=value fragment according to the
''' column type.
''' </summary>
Public Class CCol
    Private p_eColType As IDB.enum_DBColType
    Private p_sName As String
    Private p_iNameID As Integer
    Private p_oCtl As IBaseCtl
    Private p_oDB As IDBCol
    Private p_sDBColName As String
    Private p_eDBAttribute As enum_DBAttribute
    ''' <summary>
    ''' Last value held for the column; when a control is attached, it is overwritten from the
    ''' control each time sVal is read.
    ''' </summary>
    Private p_sVal As String

    ''' <summary>
    ''' Derived from eDBAttribute, where a primary key also counts as updateable. Setting No drops
    ''' any attribute, including a primary key; setting Yes only upgrades NoAttribute to
    ''' DBUpdateable and leaves a primary key in place.
    ''' </summary>
    Public Property eDBUpdateable() As enum_DBUpdateable
        Get
            If eDBAttribute = enum_DBAttribute.DBPrimaryKey Then
                Return enum_DBUpdateable.Yes
            ElseIf eDBAttribute = enum_DBAttribute.DBUpdateable Then
                Return enum_DBUpdateable.Yes
            Else
                Return enum_DBUpdateable.No
            End If
        End Get
        Set(ByVal value As enum_DBUpdateable)
            If value = enum_DBUpdateable.No Then
                eDBAttribute = enum_DBAttribute.NoAttribute
            Else
                If eDBAttribute = enum_DBAttribute.NoAttribute Then
                    eDBAttribute = enum_DBAttribute.DBUpdateable
                End If
            End If
        End Set
    End Property

    Public Enum enum_DBUpdateable
        Yes
        No
    End Enum

    Public Enum enum_DBPrimarykey
        Yes
        No
    End Enum

    ''' <summary>
    ''' Setting this has no effect while the attribute is NoAttribute, so a column must be made
    ''' updateable before it can become a primary key; setting No demotes a key to DBUpdateable.
    ''' </summary>
    Public Property eDBPrimarykey() As enum_DBPrimarykey
        Get
            If eDBAttribute = enum_DBAttribute.DBPrimaryKey Then
                Return enum_DBPrimarykey.Yes
            Else
                Return enum_DBPrimarykey.No
            End If
        End Get
        Set(ByVal value As enum_DBPrimarykey)
            If eDBAttribute = enum_DBAttribute.NoAttribute Then
                Exit Property
            End If
            If value = enum_DBPrimarykey.No Then
                eDBAttribute = enum_DBAttribute.DBUpdateable
            Else
                eDBAttribute = enum_DBAttribute.DBPrimaryKey
            End If
        End Set
    End Property

    Public Enum enum_DBAttribute
        DBUpdateable
        DBPrimaryKey
        NoAttribute
    End Enum

    Public Property eDBAttribute() As enum_DBAttribute
        Get
            Return p_eDBAttribute
        End Get
        Set(ByVal value As enum_DBAttribute)
            p_eDBAttribute = value
        End Set
    End Property

    Public Property eColType() As IDB.enum_DBColType
        Get
            Return p_eColType
        End Get
        Set(ByVal value As IDB.enum_DBColType)
            p_eColType = value
        End Set
    End Property

    Public Property sName() As String
        Get
            Return p_sName
        End Get
        Set(ByVal value As String)
            p_sName = value
        End Set
    End Property

    Public Property iNameID() As Integer
        Get
            Return p_iNameID
        End Get
        Set(ByVal value As Integer)
            p_iNameID = value
        End Set
    End Property

    Public Property oCtl() As IBaseCtl
        Get
            Return p_oCtl
        End Get
        Set(ByVal value As IBaseCtl)
            p_oCtl = value
        End Set
    End Property

    Public Property oDB() As IDBCol
        Get
            Return p_oDB
        End Get
        Set(ByVal value As IDBCol)
            p_oDB = value
        End Set
    End Property

    Public Property sDBColName() As String
        Get
            Return p_sDBColName
        End Get
        Set(ByVal value As String)
            p_sDBColName = value
        End Set
    End Property

    ''' <summary>
    ''' Alias for sVal, so it also refreshes from, or writes through to, the control.
    ''' </summary>
    Public Property sBufferVal() As String
        Get
            Return sVal
        End Get
        Set(ByVal value As String)
            sVal = value
        End Set
    End Property

    Public Property sVal() As String
        Get
            setBufferFromCtl()
            Return p_sVal
        End Get
        Set(ByVal value As String)
            p_sVal = value
            setCtlFromBuffer()
        End Set
    End Property

    Public Sub setCtlFromDB()
        If IsNothing(oCtl) Then Exit Sub
        If Str.IsSP(sDBColName) Then Exit Sub
        ' The database column object is looked up by name in CApp.Cols once and then cached in oDB
        ' for later calls.
        If IsNothing(oDB) Then oDB = CApp.Cols(sDBColName)
        With oCtl
            .sBufferValue = oDB.getBufferVal
        End With
    End Sub

    ''' <summary>
    ''' Number values go through S2Dbl and setDBNumNull, while string and date values are both
    ''' formatted with setDBStr; any other column type returns an empty Str. The value is read
    ''' through sVal, so an attached control's current content is what gets written.
    ''' </summary>
    Public Function getColUpdateSQL() As Str
        Dim s As New Str
        Dim n As Num
        If Me.eColType = IDB.enum_DBColType.Number Then
            n = New Num(New Str(sVal).S2Dbl)
            s.Add(sDBColName & "=" & n.setDBNumNull)
        ElseIf Me.eColType = IDB.enum_DBColType.Str Then
            s.Add(sDBColName & "=" & New Str(sVal).setDBStr)
        ElseIf Me.eColType = IDB.enum_DBColType.Date_enum Then
            s.Add(sDBColName & "=" & New Str(sVal).setDBStr)
        Else
        End If
        Return s
    End Function

    Public Sub New(ByVal wi_eColType As IDB.enum_DBColType, ByVal wi_sName As String, ByVal wi_iID As Integer, Optional ByVal wi_oCtl As System.Windows.Forms.Control = Nothing, Optional ByVal wi_sDBColName As String = "", Optional ByVal weDBAttribute As enum_DBAttribute = enum_DBAttribute.DBUpdateable)
        eColType = wi_eColType
        iNameID = wi_iID
        sName = wi_sName
        oCtl = wi_oCtl
        sDBColName = wi_sDBColName

        ' A column with no database name never gets a database attribute, whatever weDBAttribute
        ' says, so both eDBUpdateable and eDBPrimarykey report No for it.
        If Str.IsSP(sDBColName) Then
            eDBAttribute = enum_DBAttribute.NoAttribute
        Else
            eDBAttribute = weDBAttribute
        End If
    End Sub

    Public Sub setCtlFromBuffer()
        If IsNothing(oCtl) Then Exit Sub
        oCtl.sBufferValue = p_sVal
    End Sub

    ''' <summary>
    ''' Without a control the stored value is left as is, which makes sVal behave as a plain field.
    ''' </summary>
    Public Sub setBufferFromCtl()
        If IsNothing(oCtl) Then
            Exit Sub
        End If
        p_sVal = oCtl.sBufferValue
    End Sub

    Public Overridable Sub Clear()
        If Not IsNothing(oCtl) Then oCtl.Clear()
        ' Assigning through sVal also writes the empty value into the control after the control's
        ' own Clear.
        sVal = ""
    End Sub
End Class
