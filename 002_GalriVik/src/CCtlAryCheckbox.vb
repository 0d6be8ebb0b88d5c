''' <summary>
''' Builds a column of checkbox controls from one template checkbox. Make records the template's
''' name and parent and adds a first row at the template's own position. It then adds each further
''' row by cloning the current last row one margin lower, and finally removes the template from its
''' parent. Each clone starts hidden, is named from the base name plus a two-digit row number, gets
''' the shared array handlers and is appended to the collection the indexer reads.
''' </summary>
Public Class CCtlAryCheckbox
    Inherits CCtlAry

    Overrides Sub AddRow(ByVal iLineMargin As Integer, Optional ByVal wi_oSrc As Control = Nothing)
        Dim iRowCnt As Integer = p_oCol.Count()
        Dim iCurTop As Integer

        Dim oSrc As CCheckBox = wi_oSrc
        iCurTop = 0
        If IsNothing(oSrc) Then
            ' With no source given, the last existing row is cloned, so p_oCol must already hold a
            ' row; Make guarantees this by adding the template row first.
            oSrc = Me(iRowCnt - 1)
            iCurTop = oSrc.Top + iLineMargin
        Else
            iCurTop = oSrc.Top
        End If


        Dim o As CCheckBox

        o = oSrc.Clone()
        o.Top = iCurTop
        o.Name = oSrc.sBaseName & "_" & Format(iRowCnt, "00")

        o.Visible = False
        If Not IsNothing(oParent) Then
            oParent.Controls.Add(o)
        Else
            wi_oSrc.FindForm.Controls.Add(o)
        End If


        AddHandler o.Enter, AddressOf evthdl_AryEnter
        AddHandler o.Leave, AddressOf evthdl_AryLeave
        AddHandler o.Click, AddressOf evthdl_AryClick
        AddHandler o.MouseWheel, AddressOf evthdl_AryMouseWheel

        p_oCol.Add(o)


    End Sub

    Sub Make(ByVal oSrc As CCheckBox, ByVal iRows As Integer, ByVal iLineMargin As Integer)
        p_sBaseName = oSrc.Name
        oParent = oSrc.Parent

        AddRow(iLineMargin, oSrc)

        For i As Integer = 1 To iRows - 1
            AddRow(iLineMargin, Nothing)
        Next

        oSrc.Parent.Controls.Remove(oSrc)
        oSrc = Nothing
    End Sub


    Default Public ReadOnly Property Items(ByVal iIndex As Integer) As CCheckBox
        Get
            Return p_oCol.Item(iIndex)
        End Get
    End Property
End Class
