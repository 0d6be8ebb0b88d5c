''' <summary>
''' Builds a column of CComboBox rows from one template using the same Make and AddRow sequence as
''' the other arrays. Row 0 is cloned from the template at its Top, each later row is cloned from
''' the row above, and the template is then removed from its parent. The Enter, Leave, Click,
''' DoubleClick, KeyDown, KeyPress and MouseWheel events of each clone feed the base handlers, and
''' iMaxLength sets MaxLength on every row at once.
''' </summary>
Public Class CCtlAryComboBox
    Inherits CCtlAry
    Implements ICtlary_HasMaxLengh

    Public Overrides Sub AddRow(ByVal iLineMargin As Integer, Optional ByVal wi_oSrc As System.Windows.Forms.Control = Nothing)
        Dim oNew As CComboBox
        Dim oFrm As System.Windows.Forms.Form
        Dim iIndex As Integer = p_oCol.Count
        Dim oSrc As CComboBox = wi_oSrc
        Dim Top As Integer = 0
        If IsNothing(oSrc) Then
            ' Called without a source on an empty array, Me(-1) throws, so the first call must
            ' pass the template.
            oSrc = Me(iIndex - 1)
            Top = oSrc.Top + iLineMargin
        Else
            Top = oSrc.Top
        End If

        oNew = oSrc.Clone

        oNew.Top = Top
        oNew.Name = oSrc.sBaseName & "_" & Format(iIndex, "00")
        oNew.Visible = False
        If Not IsNothing(oParent) Then
            oParent.Controls.Add(oNew)
        Else
            oFrm = wi_oSrc.FindForm
            oFrm.Controls.Add(oNew)
        End If

        ' Handlers are attached to the clone only; the template itself is never wired and is
        ' removed by Make.
        AddHandler oNew.Enter, AddressOf evthdl_AryEnter
        AddHandler oNew.DoubleClick, AddressOf evthdl_AryDoubleClick
        AddHandler oNew.Leave, AddressOf evthdl_AryLeave
        AddHandler oNew.Click, AddressOf evthdl_AryClick
        AddHandler oNew.KeyDown, AddressOf evthdl_AryKeyDown
        AddHandler oNew.KeyPress, AddressOf evthdl_AryKeyPress
        AddHandler oNew.MouseWheel, AddressOf evthdl_AryMouseWheel
        p_oCol.Add(oNew)

    End Sub

    Public Sub Make(ByVal oSrc As CComboBox, _
                    ByVal iRows As Integer, _
                    ByVal iLineMargin As Integer)

        p_sBaseName = oSrc.Name
        oParent = oSrc.Parent

        AddRow(iLineMargin, oSrc)
        For idx As Integer = 1 To iRows - 1
            AddRow(iLineMargin)
        Next
        oSrc.Parent.Controls.Remove(oSrc)
        oSrc = Nothing

    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal iIndex As Integer) As CComboBox
        Get
            Return p_oCol.Item(iIndex)
        End Get
    End Property

    ''' <summary>
    ''' Only rows already in the list are changed, so set this after Make.
    ''' </summary>
    Public WriteOnly Property iMaxLength() As Integer Implements ICtlary_HasMaxLengh.iMaxLength
        Set(ByVal Value As Integer)
            Dim oCtl As CComboBox
            For Each ctl As IBaseCtl In oCol
                oCtl = ctl
                oCtl.MaxLength = Value
            Next

        End Set
    End Property

End Class
