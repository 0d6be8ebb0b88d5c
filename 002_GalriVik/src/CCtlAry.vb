''' <summary>
''' Holds one column of cloned controls as an ordered list and turns each control's own events into
''' array events that carry the row's position. Subclasses fill the list in AddRow and hook their
''' controls' events to the evthdl_Ary handlers. Each handler finds the sender with IndexOf, stores
''' that position in a CCtlAry_EventArgs and passes it through an overridable On method that raises
''' the matching event. Visible, Left, Width and oParent push one value to every control in the
''' list, while the Left and Width getters read only the first row.
''' </summary>
Public MustInherit Class CCtlAry
    Sub New()
    End Sub

    Public ReadOnly Property oCtlAry() As CCtlAry
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Each subclass's Make sets this to the template control's name, but AddRow names new rows
    ''' from the template's own sBaseName, not from this field.
    ''' </summary>
    Protected p_sBaseName As New Str
    Public Property sBaseName() As Str
        Get
            Return p_sBaseName
        End Get

        Set(ByVal Value As Str)
            ' Keeps a new Str built from Value rather than the caller's instance.
            p_sBaseName = New Str(Value)
        End Set
    End Property

    ''' <summary>
    ''' Overrides clone either oSrc, placing the copy at oSrc.Top, or the current last row, placing
    ''' the copy iLineHeight below that row's Top, then add it to oParent and to the end of p_oCol.
    ''' </summary>
    Public MustOverride Sub AddRow(ByVal iLineHeight As Integer, Optional ByVal oSrc As System.Windows.Forms.Control = Nothing)

    ''' <summary>
    ''' A row's position in this list is the row number reported in events, and AddCtl can leave
    ''' Nothing entries in it.
    ''' </summary>
    Protected p_oCol As New List(Of IBaseCtl)

    Public Sub evthdl_AryEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wrk As New CCtlAry_EventArgs
        ' IndexOf gives -1 when the sender is not in the list, for example after oCol was
        ' replaced, so listeners can receive iIndex -1; every handler below works the same way.
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryEnter(wrk)
    End Sub

    Public Event evt_AryLeave(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
    Public Sub evthdl_AryLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryLeave(wrk)
    End Sub


    Public Event evt_AryClick(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
    Public Sub evthdl_AryClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryClick(wrk)
    End Sub

    Public Event evt_AryDoubleClick(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
    Public Sub evthdl_AryDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryDoubleClick(wrk)
    End Sub

    Public Event evt_AryValidating(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
    ''' <summary>
    ''' Only the row position is forwarded, and the control's CancelEventArgs does not reach
    ''' evt_AryValidating listeners.
    ''' </summary>
    Public Sub evthdl_AryValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryValidating(wrk)
    End Sub

    Public Event evt_AryValidated(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
    Public Sub evthdl_AryValidated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryValidated(wrk)
    End Sub

    Public Event evt_KeyDown(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs, ByVal k As System.Windows.Forms.KeyEventArgs)
    Public Sub evthdl_AryKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        ' The control's own KeyEventArgs is passed on, so a listener that sets Handled or
        ' SuppressKeyPress affects that control's key handling.
        OnAryKeyDown(wrk, e)
    End Sub

    Public Event evt_keyPress(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs, ByVal k As System.Windows.Forms.KeyPressEventArgs)
    Public Sub evthdl_AryKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryKeyPress(wrk, e)
    End Sub

    Public Event evt_MouseWheel(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs, ByVal m As System.Windows.Forms.MouseEventArgs)
    Public Sub evthdl_AryMouseWheel(ByVal sender As Object, ByVal m As System.Windows.Forms.MouseEventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryMouseWheel(wrk, m)
    End Sub


    Public Event evt_KeyUp(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs, ByVal k As System.Windows.Forms.KeyEventArgs)
    Public Sub evthdl_AryKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim wrk As New CCtlAry_EventArgs
        wrk.iIndex = p_oCol.IndexOf(sender)
        OnAryKeyUp(wrk, e)
    End Sub

    ''' <summary>
    ''' Subclasses can override these On methods to act on, or hold back, an array event before
    ''' listeners see it.
    ''' </summary>
    Protected Overridable Sub OnAryEnter(ByVal e As CCtlAry_EventArgs)
        RaiseEvent evt_AryEnter(Me, e)
    End Sub

    Protected Overridable Sub OnAryLeave(ByVal e As CCtlAry_EventArgs)
        RaiseEvent evt_AryLeave(Me, e)
    End Sub

    Public Event evt_AryEnter(ByVal sender As CCtlAry, ByVal e As CCtlAry_EventArgs)
    Protected Overridable Sub OnAryClick(ByVal e As CCtlAry_EventArgs)
        RaiseEvent evt_AryClick(Me, e)
    End Sub
    Protected Overridable Sub OnAryDoubleClick(ByVal e As CCtlAry_EventArgs)
        RaiseEvent evt_AryDoubleClick(Me, e)
    End Sub

    Protected Overridable Sub OnAryValidating(ByVal e As CCtlAry_EventArgs)
        RaiseEvent evt_AryValidating(Me, e)
    End Sub

    Protected Overridable Sub OnAryValidated(ByVal e As CCtlAry_EventArgs)
        RaiseEvent evt_AryValidated(Me, e)
    End Sub

    Protected Overridable Sub OnAryKeyDown(ByVal e As CCtlAry_EventArgs, ByVal k As System.Windows.Forms.KeyEventArgs)
        RaiseEvent evt_KeyDown(Me, e, k)
    End Sub

    Protected Overridable Sub OnAryKeyPress(ByVal e As CCtlAry_EventArgs, ByVal k As System.Windows.Forms.KeyPressEventArgs)
        RaiseEvent evt_keyPress(Me, e, k)
    End Sub

    Protected Overridable Sub OnAryMouseWheel(ByVal e As CCtlAry_EventArgs, ByVal m As System.Windows.Forms.MouseEventArgs)
        RaiseEvent evt_MouseWheel(Me, e, m)
    End Sub

    Protected Overridable Sub OnAryKeyUp(ByVal e As CCtlAry_EventArgs, ByVal k As System.Windows.Forms.KeyEventArgs)
        RaiseEvent evt_KeyUp(Me, e, k)
    End Sub

    ''' <summary>
    ''' Setting a new list does not move or unhook the controls already created, and their handlers
    ''' then look themselves up in the new list.
    ''' </summary>
    Public Property oCol() As List(Of IBaseCtl)
        Get
            Return p_oCol
        End Get
        Set(ByVal Value As List(Of IBaseCtl))
            p_oCol = Value
        End Set
    End Property

    ''' <summary>
    ''' Out-of-range indexes throw from List.Item; subclasses shadow this with typed versions, and
    ''' the button array's version returns Nothing instead.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As IBaseCtl
        Get
            Return p_oCol.Item(iIndex)
        End Get
    End Property

    Public ReadOnly Property Index(ByVal oCtl As IBaseCtl) As Integer
        Get
            Return p_oCol.IndexOf(oCtl)
        End Get
    End Property

    ''' <summary>
    ''' Removes the last row from its parent's Controls before dropping it from the list. On an
    ''' empty list iLast is -1 and Item(-1) throws, and a Nothing entry fails at ctl.Parent.
    ''' </summary>
    Public Sub DelRow()
        Dim iLast As Integer
        iLast = p_oCol.Count - 1
        Dim ctl As System.Windows.Forms.Control = p_oCol.Item(iLast)
        ctl.Parent.Controls.Remove(ctl)
        p_oCol.RemoveAt(iLast)
    End Sub

    Private p_bVisible As Boolean
    ''' <summary>
    ''' The getter returns the last value set here, not the controls' state. Rows come from AddRow
    ''' hidden and stay hidden until this setter runs.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return p_bVisible
        End Get
        Set(ByVal Value As Boolean)
            p_bVisible = Value
            Dim ctl As System.Windows.Forms.Control
            For Each ctl In p_oCol
                ctl.Visible = Value
            Next
        End Set
    End Property

    Public Sub AddCtl(ByVal oCtl As IBaseCtl, ByVal index As Integer)
        ' Pads with Nothing until the index exists: with Count 2 and index 4, the loop runs for i
        ' = 1 to 3 and adds three entries so Count is 5, then slot 4 is set. An index already in
        ' range is simply overwritten.
        If p_oCol.Count - 1 < index Then
            For i As Integer = p_oCol.Count - 1 To index - 1
                p_oCol.Add(Nothing)
            Next
        End If
        p_oCol(index) = oCtl

    End Sub

    ''' <summary>
    ''' Reads row 0 only, so an empty list throws, while the setter lines up every row at the same
    ''' Left.
    ''' </summary>
    Public Property Left() As Integer
        Get
            Return DirectCast(oCol(0), System.Windows.Forms.Control).Left
        End Get

        Set(ByVal Value As Integer)
            For Each ctl As IBaseCtl In oCol
                DirectCast(ctl, System.Windows.Forms.Control).Left = Value
            Next
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return DirectCast(oCol(0), System.Windows.Forms.Control).Width
        End Get

        Set(ByVal Value As Integer)
            For Each ctl As IBaseCtl In oCol
                DirectCast(ctl, System.Windows.Forms.Control).Width = Value
            Next
        End Set
    End Property

    Public ReadOnly Property oControls() As List(Of IBaseCtl)
        Get
            Return oCol
        End Get
    End Property

    Private p_oParent As System.Windows.Forms.Control
    ''' <summary>
    ''' Make sets this before its first AddRow so the clones are added to the template's container.
    ''' Setting it later moves every existing row to the new parent.
    ''' </summary>
    Public Property oParent() As System.Windows.Forms.Control
        Get
            Return p_oParent
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            p_oParent = Value
            Dim oCtl As System.Windows.Forms.Control
            For Each ctl As IBaseCtl In oCol
                oCtl = ctl
                oCtl.Parent = p_oParent
            Next
        End Set
    End Property

End Class
