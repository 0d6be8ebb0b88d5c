''' <summary>
''' Builds a column of CDateTimePicker rows from one template with the same clone-and-stack sequence
''' as the other arrays. The Enter, Leave, Click, DoubleClick, KeyDown, KeyPress and MouseWheel
''' events of each clone are wired to the base handlers. Unlike the other Make methods, this one
''' stores the template's name through the sBaseName property, so the name goes through New Str.
''' </summary>
Public Class CCtlAryDateTimePicker
    Inherits CCtlAry

    Public Overrides Sub AddRow(ByVal iLineMargin As Integer, Optional ByVal wi_oSrc As System.Windows.Forms.Control = Nothing)
        Dim oNew As CDateTimePicker
        Dim oFrm As System.Windows.Forms.Form
        Dim iIndex As Integer = p_oCol.Count
        Dim oSrc As CDateTimePicker = wi_oSrc
        Dim Top As Integer = 0
        If IsNothing(oSrc) Then
            oSrc = Me(iIndex - 1)
            Top = oSrc.Top + iLineMargin
        Else
            Top = oSrc.Top
        End If

        oNew = oSrc.Clone

        oNew.Top = Top
        ' The suffix uses two digits, so rows 0 through 99 are named name_00 to name_99.
        oNew.Name = oSrc.sBaseName & "_" & Format(iIndex, "00")
        oNew.Visible = False
        If Not IsNothing(oParent) Then
            oParent.Controls.Add(oNew)
        Else
            oFrm = wi_oSrc.FindForm
            oFrm.Controls.Add(oNew)
        End If

        AddHandler oNew.Enter, AddressOf evthdl_AryEnter
        AddHandler oNew.DoubleClick, AddressOf evthdl_AryDoubleClick
        AddHandler oNew.Leave, AddressOf evthdl_AryLeave
        AddHandler oNew.Click, AddressOf evthdl_AryClick
        AddHandler oNew.KeyDown, AddressOf evthdl_AryKeyDown
        AddHandler oNew.KeyPress, AddressOf evthdl_AryKeyPress
        AddHandler oNew.MouseWheel, AddressOf evthdl_AryMouseWheel
        p_oCol.Add(oNew)

    End Sub

    Public Sub Make(ByVal oSrc As CDateTimePicker, _
                    ByVal iRows As Integer, _
                    ByVal iLineMargin As Integer)

        sBaseName = oSrc.Name
        oParent = oSrc.Parent

        AddRow(iLineMargin, oSrc)
        For idx As Integer = 1 To iRows - 1
            AddRow(iLineMargin)
        Next
        ' The template is removed only after every clone exists, since row 0 is cloned from it.
        oSrc.Parent.Controls.Remove(oSrc)
        oSrc = Nothing

    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal iIndex As Integer) As CDateTimePicker
        Get
            Return p_oCol.Item(iIndex)
        End Get
    End Property

End Class
