''' <summary>
''' Builds a column of CButton rows from one template button. Make records the template's name and
''' container, clones the template as row 0, clones each following row from the one above, and then
''' takes the template off its parent so only the clones remain. Only Click and MouseWheel are
''' routed to the base handlers, so for buttons the array raises just those two events.
''' </summary>
Public Class CCtlAryButton
    Inherits CCtlAry

    Public Overrides Sub AddRow(ByVal iLineMargin As Integer, Optional ByVal wi_oSrc As System.Windows.Forms.Control = Nothing)
        Dim oNew As CButton
        Dim oFrm As System.Windows.Forms.Form
        Dim iIndex As Integer = p_oCol.Count
        Dim oSrc As CButton = wi_oSrc
        Dim Top As Integer = 0
        If IsNothing(oSrc) Then
            ' Without a source, the last row acts as the template: with a Top of 10 and a margin
            ' of 25, rows land at 10, 35 and 60.
            oSrc = Me(iIndex - 1)
            Top = oSrc.Top + iLineMargin
        Else
            Top = oSrc.Top
        End If

        oNew = oSrc.Clone

        oNew.Top = Top
        ' Row 3 of a button whose sBaseName is btnA gets the name btnA_03.
        oNew.Name = oSrc.sBaseName & "_" & Format(iIndex, "00")
        oNew.Visible = False
        If Not IsNothing(oParent) Then
            oParent.Controls.Add(oNew)
        Else
            oFrm = wi_oSrc.FindForm
            oFrm.Controls.Add(oNew)
        End If

        AddHandler oNew.Click, AddressOf evthdl_AryClick
        AddHandler oNew.MouseWheel, AddressOf evthdl_AryMouseWheel

        p_oCol.Add(oNew)

    End Sub

    Public Sub Make(ByVal oSrc As CButton, _
                    ByVal iRows As Integer, _
                    ByVal iLineMargin As Integer)

        p_sBaseName = oSrc.Name
        oParent = oSrc.Parent

        AddRow(iLineMargin, oSrc)
        ' The first row always comes from oSrc, so an iRows of 0 or less still yields one row.
        For idx As Integer = 1 To iRows - 1
            AddRow(iLineMargin)
        Next
        oSrc.Parent.Controls.Remove(oSrc)
        oSrc = Nothing

    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal iIndex As Integer) As CButton
        Get
            ' Unlike the other arrays, an out-of-range index gives Nothing instead of throwing.
            If oCol.Count - 1 < iIndex Then
                Return Nothing
            ElseIf iIndex < 0 Then
                Return Nothing
            Else
                Return p_oCol.Item(iIndex)
            End If
        End Get
    End Property

    Public Function FindIndex(ByVal woCtl As System.Windows.Forms.Control) As Integer
        Dim oCtl As CButton
        ' Returns -1 for anything that is not a CButton or not a row of this array.
        If Not TypeOf woCtl Is CButton Then
            Return -1
        End If
        oCtl = CType(woCtl, CButton)
        If oCol.Contains(oCtl) Then
            Return oCol.IndexOf(oCtl)
        Else
            Return -1
        End If
    End Function

End Class
