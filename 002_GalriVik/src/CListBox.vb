' Extends a WinForms list box to fit the shared control interfaces, treating the selected item as
' the control's text and letting items be reordered by drag and drop. Text reads the item at
' SelectedIndex and writes by searching the items for a matching string; sBufferValue and Clear
' both act through that selection. Lock disables the list with system colors, or restores the
' colors stored in the attribute. A left-button drag past the system drag size starts a move that
' carries the pressed index. A drop on a list of this type swaps that item with the one under the
' pointer.
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.ComponentModel.Design.Serialization
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

<ToolboxBitmap(GetType(System.Windows.Forms.ListBox))> _
Public Class CListBox
    Inherits System.Windows.Forms.ListBox
    Implements IBaseCtl, IBaseCtl_Lock
    Implements IBaseCtl_Attribute
    Implements ICloneable

    '*************************************

    Private p_sBaseName As New Str
    ''' <summary>
    ''' Created with the field so Lock, Init and Clone have an attribute before any is assigned.
    ''' </summary>
    Private p_oAtr As New CBaseCtl_CtlAttribute

    '*************************************


    <Browsable(False)> Private Property oAttribute As CBaseCtl_CtlAttribute Implements IBaseCtl_Attribute.oAttribute
        Get
            Return p_oAtr
        End Get
        Set(ByVal value As CBaseCtl_CtlAttribute)
            p_oAtr = value
        End Set
    End Property

    <Browsable(False)> Public Property sBaseName() As Str Implements IBaseCtl.sBaseName
        Get
            Return p_sBaseName
        End Get
        Set(ByVal value As Str)
            p_sBaseName = value
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property sStr() As Str
        Get
            Return New Str(Me.Text)
        End Get
    End Property

    Public Overloads Property Enabled() As Boolean Implements IBaseCtl.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Locking applies the system control colors. Unlocking puts back oOrgFColor and oOrgBColor
    ''' from the attribute, so those must hold the wanted colors before unlocking.
    ''' </summary>
    Public WriteOnly Property Lock() As Boolean Implements IBaseCtl_Lock.Lock
        Set(ByVal value As Boolean)
            If value Then
                Enabled = False
                MyBase.ForeColor = System.Drawing.SystemColors.ControlText
                MyBase.BackColor = System.Drawing.SystemColors.Control
            Else
                Enabled = True
                MyBase.ForeColor = oAttribute.oOrgFColor
                MyBase.BackColor = oAttribute.oOrgBColor
            End If
        End Set
    End Property

    Public Sub Clear() Implements IBaseCtl.Clear
        ' Only the selection is cleared; the items stay.
        MyBase.SelectedIndex = -1
    End Sub

    Public Sub Init() Implements IBaseCtl.Init
        CForm.setAttribute(Me, oAttribute)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        ' Records this list as the form's last entered control only when the host is a CForm; any
        ' other form is left alone.
        Dim oFrm As Form = Me.FindForm()
        If TypeOf (oFrm) Is CForm Then
            DirectCast(oFrm, CForm).oLastCtl = Me
        End If
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim rCtl As New CListBox
        Dim oItem As Object

        rCtl.BackColor = MyBase.BackColor
        rCtl.BorderStyle = Me.BorderStyle
        rCtl.CausesValidation = MyBase.CausesValidation
        rCtl.ColumnWidth = Me.ColumnWidth
        rCtl.DisplayMember = MyBase.DisplayMember
        rCtl.Enabled = Me.Enabled
        rCtl.Font = MyBase.Font
        rCtl.ForeColor = MyBase.ForeColor
        rCtl.FormatString = MyBase.FormatString
        rCtl.FormattingEnabled = MyBase.FormattingEnabled
        rCtl.HorizontalExtent = Me.HorizontalExtent
        rCtl.HorizontalScrollbar = Me.HorizontalScrollbar
        rCtl.ImeMode = MyBase.ImeMode
        rCtl.ItemHeight = Me.ItemHeight

        ' Items are added as the same objects, so the clone shares item instances with this list.
        For Each oItem In Items
            rCtl.Items.Add(oItem)
        Next

        rCtl.Location = MyBase.Location
        rCtl.MultiColumn = Me.MultiColumn
        rCtl.ScrollAlwaysVisible = Me.ScrollAlwaysVisible
        rCtl.SelectionMode = Me.SelectionMode
        rCtl.Size = MyBase.Size
        rCtl.Sorted = Me.Sorted
        rCtl.TabIndex = MyBase.TabIndex
        rCtl.TabStop = MyBase.TabStop
        rCtl.Tag = MyBase.Tag
        rCtl.Visible = Me.Visible
        rCtl.sBaseName = New Str(Me.sBaseName)
        rCtl.oAttribute = DirectCast(oAttribute.Clone, CBaseCtl_CtlAttribute)

        Clone = rCtl
    End Function

    <Browsable(False)> Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
        Get
            Return Me.Text
        End Get
        Set(ByVal value As Str)
            Me.Text = value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            ' With nothing selected the text is empty; otherwise the selected item is returned as
            ' a String.
            If Me.SelectedIndex = -1 Then Return ""
            Return Me.Items(Me.SelectedIndex)
        End Get
        Set(ByVal value As String)
            ' The selection is reset first, so a value with no matching item leaves nothing
            ' selected. The loop does not stop at a match, so with items A, B, A, setting "A"
            ' selects index 2.
            Me.SelectedIndex = -1
            For i As Integer = 0 To Me.Items.Count - 1
                If CStr(Me.Items(i)) = value Then
                    Me.SelectedIndex = i
                End If
            Next
        End Set
    End Property

    Public Sub Focus() Implements IBaseCtl.Focus
        MyBase.Focus()
    End Sub

    Public Overloads Property Visible() As Boolean Implements IBaseCtl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Where the left button went down, reset to Point.Empty on release; OnMouseMove measures from
    ''' it to decide when a drag begins.
    ''' </summary>
    Private mouseDownPoint As Point
    Private dragDropSourceItemIndex As Integer

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A drag starts from the item pressed; on no item (-1) it does not start.
        Me.mouseDownPoint = e.Location
        Me.dragDropSourceItemIndex = Me.IndexFromPoint(e.Location)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.mouseDownPoint = Point.Empty
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
            ' A DragSize rectangle is centred on the pointer, and the drag starts once that
            ' rectangle no longer holds the press point. With a 4 by 4 size, a press at (10,10)
            ' and a move to (13,10) give a rectangle starting at X 11, so the drag begins.
            Dim dragRect As Rectangle = New Rectangle(e.X - SystemInformation.DragSize.Width \ 2, e.Y - SystemInformation.DragSize.Height \ 2, SystemInformation.DragSize.Width, SystemInformation.DragSize.Height)

            If Not dragRect.Contains(Me.mouseDownPoint) AndAlso dragDropSourceItemIndex <> -1 Then
                Dim itemData As DragDropItemData = New DragDropItemData(dragDropSourceItemIndex)
                ' The drag offers only Move and carries nothing but the source index.
                Me.DoDragDrop(itemData, DragDropEffects.Move)
            End If
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' Only DragDropItemData is accepted; any other drag, such as files or text, shows no drop
        ' effect.
        If drgevent.Data.GetDataPresent(GetType(DragDropItemData)) Then
            drgevent.Effect = DragDropEffects.Move
        Else
            drgevent.Effect = DragDropEffects.None
        End If
        MyBase.OnDragEnter(drgevent)
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        If drgevent.Data.GetDataPresent(GetType(DragDropItemData)) Then
            ' The drop point arrives in screen coordinates and is converted before hit-testing; a
            ' drop below the last item targets the last item.
            Dim dropIndex As Integer = Me.IndexFromPoint(Me.PointToClient(New Point(drgevent.X, drgevent.Y)))
            If dropIndex = -1 Then dropIndex = Me.Items.Count - 1

            Dim itemData As DragDropItemData = CType(drgevent.Data.GetData(GetType(DragDropItemData)), DragDropItemData)

            Dim I As Object

            ' Swaps the two items rather than inserting. Dragging item 0 of A,B,C onto item 2
            ' gives C,B,A.
            ' Only an item of this list dropped on one of its items is moved: an empty list, or a
            ' row this list lacks, moves nothing.
            If dropIndex >= 0 AndAlso itemData.Index < Me.Items.Count Then
                I = Me.Items(itemData.Index)
                Me.Items(itemData.Index) = Me.Items(dropIndex)
                Me.Items(dropIndex) = I

                ' Selecting by object highlights the moved item; when equal items exist, the first
                ' of them is selected.
                Me.SelectedItem = I
            End If
        End If
        MyBase.OnDragDrop(drgevent)
    End Sub

    ''' <summary>
    ''' Holds only an index, so the drop handler reads the item from its own Items at drop time.
    ''' </summary>
    Private Structure DragDropItemData
        Private m_Index As Integer

        Public Sub New(ByVal index As Integer)
            m_Index = index
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property
    End Structure

    Public Sub New()
        MyBase.New()
        ' Without AllowDrop the list raises no drag-enter or drop events, and the reordering
        ' handlers would never run.
        AllowDrop = True
    End Sub
End Class
