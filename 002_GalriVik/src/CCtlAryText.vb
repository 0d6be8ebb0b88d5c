''' <summary>
''' Builds a column of CTextBox rows from one template and adds per-row validation setup on top of
''' the shared clone-and-stack sequence. Besides the focus, click, key and wheel events, each
''' clone's Validating and Validated events also feed the base handlers. oNameCtl pairs each text
''' row with the label at the same index, SetCheck then gives each row its own CCheck copied from a
''' template check, and iMaxLength sets MaxLength on all rows.
''' </summary>
Public Class CCtlAryText
    Inherits CCtlAry
    Implements ICtlary_HasMaxLengh

    Public Overrides Sub AddRow(ByVal iLineMargin As Integer, Optional ByVal wi_oSrc As System.Windows.Forms.Control = Nothing)
        Dim oNew As CTextBox
        Dim oFrm As System.Windows.Forms.Form
        Dim iIndex As Integer = p_oCol.Count
        Dim oSrc As CTextBox = wi_oSrc
        Dim Top As Integer = 0
        If IsNothing(oSrc) Then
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

        AddHandler oNew.Enter, AddressOf evthdl_AryEnter
        AddHandler oNew.DoubleClick, AddressOf evthdl_AryDoubleClick
        AddHandler oNew.Leave, AddressOf evthdl_AryLeave
        AddHandler oNew.Click, AddressOf evthdl_AryClick
        AddHandler oNew.KeyDown, AddressOf evthdl_AryKeyDown
        AddHandler oNew.KeyPress, AddressOf evthdl_AryKeyPress
        AddHandler oNew.MouseWheel, AddressOf evthdl_AryMouseWheel
        ' Both validation events are wired, so the array raises evt_AryValidated and
        ' evt_AryValidating for every text row.
        AddHandler oNew.Validated, AddressOf evthdl_AryValidated
        AddHandler oNew.Validating, AddressOf evthdl_AryValidating
        p_oCol.Add(oNew)

    End Sub

    Public Sub Make(ByVal oSrc As CTextBox, _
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

    Default Public Shadows ReadOnly Property Item(ByVal iIndex As Integer) As CTextBox
        Get
            Return p_oCol.Item(iIndex)
        End Get
    End Property

    Public WriteOnly Property oNameCtl() As CCtlAryLabel
        Set(ByVal value As CCtlAryLabel)
            For i As Integer = 0 To oCol.Count - 1
                ' Row i gets label row i. Assign this before SetCheck, which copies each row's
                ' oNameCtl into that row's check.
                Me.Item(i).oNameCtl = value(i)
            Next
        End Set
    End Property

    Public Sub SetCheck(ByVal oChk As CCheck)
        For i As Integer = 0 To oCol.Count - 1
            ' A Nothing template leaves every row's existing check untouched.
            If Not IsNothing(oChk) Then
                ' Each row gets a separate CCheck whose oCtl points at that row, so no check is
                ' shared between rows.
                Dim wrk As New CCheck
                wrk.SQL = oChk.SQL
                wrk.oCtl = Me.Item(i)
                wrk.delCheckFunc = oChk.delCheckFunc
                wrk.sDefaultMsg = oChk.sDefaultMsg
                wrk.sMsg = oChk.sMsg
                wrk.oNameCtl = Me.Item(i).oNameCtl
                Me.Item(i).oCheck = wrk
            End If
        Next
    End Sub

    Public WriteOnly Property iMaxLength() As Integer Implements ICtlary_HasMaxLengh.iMaxLength
        Set(ByVal Value As Integer)
            ' Negative lengths are ignored, and every row keeps its current MaxLength.
            If Value < 0 Then
                Exit Property
            End If
            For i As Integer = 0 To oCol.Count - 1
                Me.Item(i).MaxLength = Value
            Next
        End Set
    End Property

End Class
