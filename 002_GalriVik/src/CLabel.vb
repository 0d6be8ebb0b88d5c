' Extends a WinForms label so it shows values formatted by eType and can act as a clickable,
' resizable header. Text set through sBufferValue goes through Formating, which reformats dates or
' numbers with the format held in oAttribute. When the result is wider than the label, Formating
' asks the hosting CForm for a tooltip. Each click that does not end a resize steps eSortOrder
' through None, Asc, Desc and back to None, raising evt_SortOrderChanging before the change and
' evt_SortOrderChanged after it. When bSortable is set, dragging from the right edge resizes the
' label, shows a temporary line control on the container or form, and raises evt_SizeChange on
' release.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports GalriVik.CDates

<ToolboxBitmap(GetType(System.Windows.Forms.Label))> _
Public Class CLabel
    Inherits System.Windows.Forms.Label
    Implements IBaseCtl_Attribute
    Implements IBaseCtl
    Implements ICloneable
    Implements IBaseCtl_Format

    '*************************************
    Private Const pC_iSizeChangeWidth As Integer = 5
    ''' <summary>
    ''' Smallest width a drag can set; a move or release at X 30 still gives a width of 50.
    ''' </summary>
    Private Const pC_iMinimumWidth As Integer = 50

    Private p_sBaseName As Str
    Private p_eType As enum_CBaseCtl_StrType
    Private p_oAtr As CBaseCtl_CtlAttribute
    ''' <summary>
    ''' True from a press in the right-edge zone until the matching mouse-up; while it is set, mouse
    ''' moves resize the label instead of updating the cursor, and clicks skip the sort step.
    ''' </summary>
    Private p_bSizeChangeFlg As Boolean
    Private p_oContainer As ContainerControl
    ''' <summary>
    ''' Created on the first move of a drag, then removed and set to Nothing on release, so each
    ''' drag builds a fresh line.
    ''' </summary>
    Private p_oLine As Label
    Private p_bSortable As Boolean
    Private p_eSortOrder As enum_SortOrder = enum_SortOrder.None

    Event evt_SizeChange(ByVal sender As CLabel)
    Event evt_SortOrderChanged(ByVal sender As CLabel)
    Event evt_SortOrderChanging(ByVal sender As CLabel)

    Public Sub OnSizeChange()
        RaiseEvent evt_SizeChange(Me)
    End Sub


    '*************************************
    Public Overloads Property Enabled() As Boolean Implements IBaseCtl.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Both objects are created here so Clone and Init never meet Nothing on a fresh label.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        oAttribute = New CBaseCtl_CtlAttribute()
        sBaseName = New Str
    End Sub

    Public Property oAttribute() As CBaseCtl_CtlAttribute Implements IBaseCtl_Attribute.oAttribute
        Get
            Return p_oAtr
        End Get
        Set(ByVal value As CBaseCtl_CtlAttribute)
            p_oAtr = value
        End Set
    End Property

    Public Property eType() As enum_CBaseCtl_StrType
        Get
            Return p_eType
        End Get
        Set(ByVal value As enum_CBaseCtl_StrType)
            p_eType = value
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

    <Browsable(False)> Public Property sBufferValue() As Str Implements IBaseCtl.sBufferValue
        Get
            ' For date and number types the getter returns the text after passing it through
            ' Str.RmSym, not the formatted text as displayed; other types return Text unchanged.
            Select Case eType
                Case enum_CBaseCtl_StrType.Date_enum, enum_CBaseCtl_StrType.EDate, enum_CBaseCtl_StrType.Num
                    Return Str.RmSym(Text)
                Case Else
                    Return Text
            End Select
        End Get
        Set(ByVal value As Str)
            ' The value is stored and then reformatted in place, so reading it back can differ
            ' from what was written.
            Me.Text = value
            Formating()
        End Set
    End Property

    Public Shadows Property Visible() As Boolean Implements IBaseCtl.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Property bSizeChangeFlg() As Boolean 'Lable Size change mode

        Get
            Return p_bSizeChangeFlg
        End Get
        Set(ByVal value As Boolean)
            p_bSizeChangeFlg = value
        End Set
    End Property
    <Browsable(False)> Protected Property oContainer() As ContainerControl 'Container for HorizontalScroll info when drawing line during width change
        Get
            Return p_oContainer
        End Get
        Set(ByVal value As ContainerControl)
            p_oContainer = value
        End Set
    End Property
    <Browsable(False)> Protected Property oLine() As Label 'Line flash during width change
        Get
            Return p_oLine
        End Get
        Set(ByVal value As Label)
            p_oLine = value
        End Set
    End Property


    ''' <summary>
    ''' The declaration order does not drive the cycle; OnClick steps None, Asc, Desc explicitly.
    ''' </summary>
    Public Enum enum_SortOrder 'Sort order of this label
        Asc
        Desc
        None
    End Enum

    Public Property bSortable() As Boolean
        Get
            Return p_bSortable
        End Get
        Set(ByVal value As Boolean)
            p_bSortable = value
        End Set
    End Property

    Public Property eSortOrder() As enum_SortOrder
        Get
            Return p_eSortOrder
        End Get
        Set(ByVal value As enum_SortOrder)
            p_eSortOrder = value

            ' Every assignment, including a reset to None, also sets ImageAlign to MiddleRight.
            ImageAlign = Drawing.ContentAlignment.MiddleRight
        End Set
    End Property


    Public Sub Clear() Implements IBaseCtl.Clear
        ' Only the text is cleared; eSortOrder and the width are kept.
        Text = ""
    End Sub

    Public Property oFormatting() As String
        Get
            Return oAttribute.sFormatting
        End Get
        Set(ByVal value As String)
            oAttribute.sFormatting = value
        End Set
    End Property


    Public Sub Init() Implements IBaseCtl.Init
        CForm.setAttribute(Me, oAttribute)
    End Sub

    Public Sub Formating() Implements IBaseCtl_Format.Formating
        ' Without an attribute there is no format to apply, so the text is left as it is and no
        ' tooltip check happens.
        If IsNothing(oAttribute) Then Exit Sub
        Dim oFmt As Str = oAttribute.sFormatting
        Select Case eType
            Case enum_CBaseCtl_StrType.Date_enum
                ' When oFmt.IsSP holds, dates fall back to the YYYY/MM/DD pattern.
                If oFmt.IsSP Then oFmt = "YYYY/MM/DD"
                MyBase.Text = Fmt(MyBase.Text, oFmt)
            Case enum_CBaseCtl_StrType.EDate
                ' EDate has no fallback pattern; the attribute's format is passed to EFmt as it
                ' stands.
                MyBase.Text = EFmt(MyBase.Text, oFmt)
            Case enum_CBaseCtl_StrType.Num
                If oFmt.IsSP Then oFmt = "#,###"

                Dim d As Double

                ' Text that does not parse as Double after Str.RmSym, such as a word, is left in
                ' that stripped form, and the method returns before the tooltip check.
                Dim oStr As New Str(MyBase.Text)
                oStr.RmSym()

                If Not Double.TryParse(oStr, d) Then
                    MyBase.Text = oStr
                    Exit Sub
                End If

                MyBase.Text = GalriVik.Num.Fmt(oStr.S2Dbl, oFmt)
        End Select

        ' The text is measured with the label's font. The tooltip is set only when the text
        ' overflows and the label sits on a form, and that form is cast to CForm, so the host must
        ' be one.
        Dim oLblSizeF As Size = TextRenderer.MeasureText(MyBase.Text, Me.Font)
        If oLblSizeF.Width > Me.Width AndAlso Not IsNothing(FindForm()) Then
            CType(FindForm(), CForm).setToolTip(Me)
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
    End Sub

    ''' <summary>
    ''' The copy takes appearance, position, text, and new copies of the name and attribute.
    ''' bSortable, eSortOrder and event handlers are not carried over, so a cloned header starts
    ''' unsortable.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim rLbl As New CLabel

        rLbl.AutoEllipsis = Me.AutoEllipsis
        rLbl.AutoSize = MyBase.AutoSize
        rLbl.BackColor = MyBase.BackColor
        rLbl.BorderStyle = Me.BorderStyle
        rLbl.CausesValidation = MyBase.CausesValidation
        rLbl.Enabled = Me.Enabled
        rLbl.FlatStyle = Me.FlatStyle
        rLbl.Font = MyBase.Font
        rLbl.ForeColor = MyBase.ForeColor
        rLbl.Location = MyBase.Location
        rLbl.Size = MyBase.Size
        rLbl.TabIndex = MyBase.TabIndex
        rLbl.TabStop = Me.TabStop
        rLbl.Tag = MyBase.Tag
        rLbl.Text = MyBase.Text
        rLbl.TextAlign = Me.TextAlign
        rLbl.Visible = Me.Visible
        rLbl.sBaseName = New Str(Me.sBaseName)
        rLbl.oAttribute = DirectCast(Me.oAttribute.Clone, CBaseCtl_CtlAttribute)
        rLbl.eType = Me.eType
        rLbl.bSizeChangeFlg = Me.bSizeChangeFlg


        Clone = rLbl
    End Function

    Public Sub Focus() Implements IBaseCtl.Focus
        MyBase.Focus()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If bSortable = False Then MyBase.OnMouseDown(e) : Exit Sub
        ' With pC_iSizeChangeWidth 5 and a width of 100, a press at X 95 or more starts a resize;
        ' a press elsewhere leaves bSizeChangeFlg unchanged.
        If e.Location.X >= (Me.Width - pC_iSizeChangeWidth) Then bSizeChangeFlg = True

        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs) 'Line indicator for Height and Width change
        If bSortable = False Then MyBase.OnMouseMove(e) : Exit Sub

        Dim oPnt As Point = e.Location

        If bSizeChangeFlg Then
            ' The line is as tall as the container or, with no container set, the form's client
            ' area, and it is added to that parent in front of the other controls.
            If IsNothing(oLine) Then
                oLine = New Label
                oLine.Width = 3
                oLine.BorderStyle = Windows.Forms.BorderStyle.Fixed3D
                oLine.Height = If(IsNothing(oContainer), FindForm.ClientSize.Height, oContainer.Height)
                oLine.Top = 0
                If IsNothing(oContainer) Then
                    FindForm.Controls.Add(oLine)
                Else
                    oContainer.Controls.Add(oLine)
                End If
                oLine.Visible = True
                oLine.BringToFront()
            End If
            ' The width follows the pointer's X in label coordinates. The line's Left is that X
            ' minus the container's horizontal scroll value, or the X itself when the line sits on
            ' the form.
            Dim iMov As Integer = e.Location.X 'Maybe scroll can be considered.
            If iMov <= pC_iMinimumWidth Then iMov = pC_iMinimumWidth

            Me.Width = iMov
            oLine.Left = iMov - If(IsNothing(oContainer), 0, oContainer.HorizontalScroll.Value)
            ' Returning here skips the cursor update and the base handler, so MouseMove
            ' subscribers see no events during a drag.
            Exit Sub
        End If

        ' Outside a drag, the cursor shows a resize arrow over the right-edge zone.
        If oPnt.X >= (Me.Width - pC_iSizeChangeWidth) Then
            Cursor = Cursors.SizeWE
        Else
            Cursor = Cursors.Default
        End If
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        If bSortable = False Then MyBase.OnMouseUp(e) : Exit Sub

        If bSizeChangeFlg Then
            ' The final width is applied and the line is detached before evt_SizeChange is raised,
            ' so handlers read the settled Width.
            bSizeChangeFlg = False
            Dim iMov As Integer = e.Location.X
            If iMov <= pC_iMinimumWidth Then iMov = pC_iMinimumWidth
            Me.Width = iMov
            oLine.Parent.Controls.Remove(oLine)
            oLine = Nothing

            OnSizeChange()
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        ' A click at the end of a resize drag (Click comes before MouseUp, while bSizeChangeFlg is
        ' still True) goes straight to the base handler; any other click advances the sort order.
        If bSizeChangeFlg = True Then MyBase.OnClick(e) : Exit Sub

        OnSortOrderChanging()
        If eSortOrder = enum_SortOrder.None Then
            eSortOrder = enum_SortOrder.Asc : OnSortOrderChanged()
        ElseIf eSortOrder = enum_SortOrder.Asc Then
            eSortOrder = enum_SortOrder.Desc : OnSortOrderChanged()
        ElseIf eSortOrder = enum_SortOrder.Desc Then
            eSortOrder = enum_SortOrder.None : OnSortOrderChanged()
        End If

        MyBase.OnClick(e)
    End Sub

    Protected Overridable Sub OnSortOrderChanged()
        RaiseEvent evt_SortOrderChanged(Me)
    End Sub
    Protected Overridable Sub OnSortOrderChanging()
        RaiseEvent evt_SortOrderChanging(Me)
    End Sub

    ''' <summary>
    ''' Each read builds a new Str from Text; changing it does not change the label.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property sStr() As Str
        Get
            Return New Str(Me.Text)
        End Get
    End Property
End Class
