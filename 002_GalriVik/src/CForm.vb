' Supplies a base form that sends function keys F1 to F12 and clicks on numbered CButton controls
' down one handler path, builds Enter-key focus rings, filters typed characters by control type,
' and rescales layouts from a 1024x768 design. OnLoad calls Init, which collects the function
' buttons into oCmdF, records in oESkip which ones cause validation, hooks their Click events and
' then calls InitCtl to link focus chains and initialise every IBaseCtl. Both the F-key path in
' OnKeyDown and the mouse path in cmdF_Click run the matching oCmdfs action first and then raise
' evt_FunckeyClick. Until setFK supplies a CCmdfs, only the event is raised. KeyPreview, set in
' Init, lets OnKeyDown and OnKeyPress see keys before the focused control does.
Imports System.Runtime.InteropServices

Public Class CForm
    Inherits System.Windows.Forms.Form
    '定数
    Private Const pC_iDesignSize_H As Integer = 1024
    Private Const pC_iDesignSize_V As Integer = 768

    ''' <summary>
    ''' Control that was active at the most recent key down, and that key's code; OnKeyDown
    ''' overwrites both on every key and Init resets them.
    ''' </summary>
    Private p_oLastCtl As System.Windows.Forms.Control
    Private p_oLastKey As System.Windows.Forms.Keys
    ''' <summary>
    ''' Function buttons indexed by number 1 to 12; Init replaces this instance with a fresh one
    ''' built from the form's CButton controls.
    ''' </summary>
    Dim WithEvents p_oCmdF As New CCtlAryButton
    Dim p_oESkip As CEskip
    Dim p_oErrorProvider As System.Windows.Forms.ErrorProvider

    Dim p_oToolTip As New System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Per-key actions set by setFK; while this is Nothing, function keys and clicks only raise
    ''' evt_FunckeyClick.
    ''' </summary>
    Dim p_oCmdfs As CCmdfs
    Dim p_oCheckCtl As IBaseCtl

    Public Property oLastCtl() As System.Windows.Forms.Control
        Get
            Return p_oLastCtl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            p_oLastCtl = Value
        End Set
    End Property
    Public Property oLastKey() As System.Windows.Forms.Keys
        Get
            Return p_oLastKey
        End Get
        Set(ByVal Value As System.Windows.Forms.Keys)
            p_oLastKey = Value
        End Set
    End Property

    Public Property oCmdF() As CCtlAryButton
        Get
            Return p_oCmdF
        End Get
        Set(ByVal Value As CCtlAryButton)
            p_oCmdF = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns sSrc untouched when the format IsSP or the value isn't numeric. Otherwise it trims
    ''' the integer part to the format's digits before the dot, keeping the rightmost ones, and the
    ''' fraction to the digits after the dot, keeping the leftmost ones, then applies Format.
    ''' Example: if wSrc holds "12345.678" after RmSym and the format is "##0.00", iFmtDot is 3,
    ''' iFmtLenght 2, iSrcLenght 5 and iSrcDotLenght 3, so Mid takes "345" from position 3 and "67"
    ''' from position 7, giving "345.67".
    ''' </summary>
    Public Shared Function CtlFormatNumber(ByVal sSrc As String, ByVal sFmt As Str) As String
        Dim iSrcLenght, iFmtLenght As Integer
        Dim iSrcDot, iFmtDot, iSrcDotLenght As Integer
        Dim sDispNum, sDispDot As String
        Dim wSrc As Str
        wSrc = New Str(sSrc)
        Dim wFmt As Str
        If sFmt.IsSP Then Return sSrc

        If IsNumeric(wSrc.Val) = False Then
            Return sSrc
        End If

        wSrc.RmSym()

        ' A lone dot left after RmSym is treated as zero, so the later numeric check and Format
        ' still get a value.
        If wSrc = "." Then wSrc = "0"

        wFmt = New Str(sFmt)

        ' InStr returns a 1-based position or 0, so any dot in the format makes this branch run;
        ' formats without a dot skip trimming and go straight to Format.
        If InStr(wFmt, ".") Then
            iFmtDot = InStr(wFmt, ".") - 1
            iFmtLenght = wFmt.Len - InStr(wFmt, ".")
            iSrcDot = InStr(wSrc, ".")

            If iSrcDot > 0 Then
                iSrcLenght = iSrcDot - 1
                iSrcDotLenght = wSrc.Len - iSrcDot
            Else
                iSrcLenght = wSrc.Len
                iSrcDotLenght = 0
            End If

            If iSrcLenght > iFmtDot Then
                sDispNum = Mid(wSrc, iSrcLenght - iFmtDot + 1, iFmtDot)
            Else
                sDispNum = Mid(wSrc, 1, iSrcLenght)
            End If

            If iSrcDotLenght > iFmtLenght Then
                sDispDot = Mid(wSrc, iSrcLenght + 2, iFmtLenght)
            Else
                sDispDot = Mid(wSrc, iSrcLenght + 2, iSrcDotLenght)
            End If

            ' A source with no dot keeps only the trimmed integer part, so no empty fraction or
            ' dangling dot is appended.
            If iSrcDot = 0 Then
                wSrc = sDispNum
            Else
                wSrc = sDispNum & "." & sDispDot
            End If
        End If

        If IsNumeric(wSrc.Val) Then
            ' A leading "-" in the format is swapped for "#" before Format, so "-#,###" reaches
            ' Format as "##,###"; setAttribute sets "-#,###" as the default for Num controls.
            If Mid(wFmt, 1, 1) = "-" Then
                Mid(wFmt, 1, 1) = "#"
            End If
            Return Format(Val(wSrc.Val), wFmt)
        Else
            Return sSrc
        End If
    End Function
    ''' <summary>
    ''' Inserts slashes according to the length of the value after RmSym: 8 characters become 4/2/2,
    ''' 6 become 2/2/2 and 4 become 2/2, so "12345678" gives "1234/56/78". Zero-padded Format
    ''' restores leading zeros that Val drops, so "0123" becomes "01/23" rather than "12/3". Other
    ''' lengths come back as RmSym left them. The 8-character test comes first, so a 6-character
    ''' input that is now 8 long is not reformatted a second time.
    ''' </summary>
    Public Shared Function CtlFormatDate(ByVal sSrc As String) As String
        Dim wSrc As Str
        wSrc = New Str(sSrc)
        wSrc.RmSym()

        If wSrc.Len = 8 Then
            wSrc = Mid(Format(Val(wSrc), "00000000"), 1, 4) & "/" & Mid(Format(Val(wSrc), "00000000"), 5, 2) & "/" & Mid(Format(Val(wSrc), "00000000"), 7, 2)
        End If
        If wSrc.Len = 6 Then
            wSrc = Mid(Format(Val(wSrc), "000000"), 1, 2) & "/" & Mid(Format(Val(wSrc), "000000"), 3, 2) & "/" & Mid(Format(Val(wSrc), "000000"), 5, 2)
        End If
        If wSrc.Len = 4 Then
            wSrc = Mid(Format(Val(wSrc), "0000"), 1, 2) & "/" & Mid(Format(Val(wSrc), "0000"), 3, 2)
        End If
        Return wSrc.Val
    End Function
    ''' <summary>
    ''' Calls Clear on each member that implements IBaseCtl and leaves other controls as they are;
    ''' members must be Controls because the loop variable is typed Control.
    ''' </summary>
    Public Sub CtlsClear(ByRef wi_oCtls As Collection)
        Dim oCtl As System.Windows.Forms.Control
        For Each oCtl In wi_oCtls
            If TypeOf oCtl Is IBaseCtl Then
                DirectCast(oCtl, IBaseCtl).Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps F1 to F12 to function numbers 1 to 12. F5 gives 5 because the Keys values of F1 to F12
    ''' are consecutive. Any other key is only recorded in oLastKey and oLastCtl.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim iTmp, iFNum As Integer '作業バッファ,FUNC番号

        oLastKey = e.KeyCode
        oLastCtl = Me.ActiveControl
        If System.Windows.Forms.Keys.F1 <= e.KeyCode And e.KeyCode <= System.Windows.Forms.Keys.F12 Then
            iFNum = e.KeyCode - System.Windows.Forms.Keys.F1 + 1
            ' Handled is set before the button checks, so a function key is consumed even when its
            ' button is missing or disabled.
            e.Handled = True
            If IsNothing(Me.oCmdF(iFNum)) Then Exit Sub
            If Not Me.oCmdF(iFNum).Enabled Then Exit Sub

            ' For numbers listed in iCheckFuncIDs, focus moves onto the button so the control
            ' being left runs its Validating pass. DoEvents lets those events finish before
            ' oESkip.IsError is read, and an error abandons the key.
            With Me.oESkip.iCheckFuncIDs
                For iTmp = 0 To .Count - 1
                    If iFNum = .Item(iTmp) Then
                        Me.oCmdF(iFNum).Focus()
                        System.Windows.Forms.Application.DoEvents()
                        If Me.oESkip.IsError Then Exit Sub
                    End If
                Next iTmp
            End With

            ' The oCmdfs action runs before the event, the same order cmdF_Click uses.
            If Not IsNothing(Me.oCmdfs) Then
                Me.oCmdfs(iFNum).oFKFunc.Invoke()
            End If

            OnFunckeyClick(iFNum)


        End If
    End Sub
    ''' <summary>
    ''' Walks the control tree depth first, adding each child and then all of its descendants. The
    ''' top control, which defaults to the form, is not itself included.
    ''' </summary>
    Public Function GetAllControls(Optional ByVal wotop As Control = Nothing _
                           ) As Control()
        Dim alControls As New ArrayList()
        Dim ctlContained As Control
        Dim ctlTop As Control

        'ctlTop で指定されたコントロールがnullの時、
        'そのコントロールは、フォーム全体となる
        ctlTop = wotop
        If IsNothing(ctlTop) Then
            ctlTop = Me
        End If

        'ctlTopに含まれるすべてのコントロールをリストに追加し、
        'さらにそれが持つすべてのコントロールをリストに追加する
        For Each ctlContained In ctlTop.Controls
            alControls.Add(ctlContained)
            alControls.AddRange(GetAllControls(ctlContained))
        Next ctlContained

        Return DirectCast(alControls.ToArray( _
            GetType(System.Windows.Forms.Control)), System.Windows.Forms.Control())
    End Function
    Public Sub Init()
        ' Appends the product version to the caption; each call to Init appends it again.
        Me.Text = Me.Text & " - " & CApp.GetProductVersion("")
        Me.oToolTip.InitialDelay = 100
        Me.oToolTip.AutoPopDelay = 4000
        Me.oToolTip.ReshowDelay = 40

        Me.oLastKey = Windows.Forms.Keys.None
        Me.oLastCtl = Nothing

        ' KeyPreview makes the form's OnKeyDown and OnKeyPress run before the focused control sees
        ' the key, and the function-key handling and character filtering depend on that.
        Me.KeyPreview = True

        Me.oCmdF = New CCtlAryButton
        For Each oCtl As Control In Me.GetAllControls(Nothing)
            If TypeOf oCtl Is CButton Then
                Dim oCmd As GalriVik.CButton
                oCmd = oCtl
                ' Only CButtons whose iID is 1 to 12 become function buttons, stored under their
                ' iID.
                If oCmd.iID >= 1 And oCmd.iID <= 12 Then Me.oCmdF.AddCtl(oCmd, oCmd.iID)
            End If
        Next oCtl
        '次のボタンを決定

        Dim iCheckId As New List(Of Integer)
        ' Buttons that cause validation are listed for the focus check in OnKeyDown. oCheckCtl
        ' ends up holding the last such button in oCol order. Every non-empty slot gets cmdF_Click
        ' as a Click handler.
        For Each oCtl As GalriVik.CButton In Me.oCmdF.oCol
            If Not IsNothing(oCtl) Then
                If oCtl.CausesValidation Then
                    iCheckId.Add(Me.oCmdF.Index(oCtl))
                    Me.oCheckCtl = oCtl
                End If
                AddHandler oCtl.Click, AddressOf cmdF_Click
            End If
        Next

        Me.oESkip.iCheckFuncIDs = iCheckId
        Me.InitCtl()
        Debug.Print("")
    End Sub
    ''' <summary>
    ''' Builds a dotted key from the control's TabIndex and its parents' TabIndex values, outermost
    ''' first. Example: TabIndex 2 inside a panel with TabIndex 5 on the form gives "002.", then
    ''' "005.002.", and the trailing dot is cut to leave "005.002". Three-digit padding makes string
    ''' order follow numeric order for TabIndex up to 999, so sorting the keys gives nested tab
    ''' order.
    ''' </summary>
    Public Sub SetTabIndex(ByVal oCtl As Control)
        If Not TypeOf oCtl Is IBaseCtl_Movefocusnext Then
            Exit Sub
        End If


        Dim wName As String = ""
        Dim oWk As Control
        oWk = oCtl
        Do
            wName = oWk.TabIndex.ToString("000") + "." + wName
            ' The loop ends only on reaching a parent whose Name equals the form's Name, so the
            ' control must sit inside this form.
            If oWk.Parent.Name = Me.Name Then Exit Do
            oWk = oWk.Parent
        Loop

        CType(oCtl, IBaseCtl_Movefocusnext).sTabIndex = Str.Left(wName, Str.Len(wName) - 1)
    End Sub
    ''' <summary>
    ''' Groups every IBaseCtl_Movefocusnext by iGroup, orders each group by its sTabIndex key, and
    ''' points each control's oNextCtl at the next one, with the last wrapping to the first. Enter
    ''' in OnKeyPress therefore cycles within a group. Controls that share a key stay in discovery
    ''' order. After that, CausesValidation is turned off on every non-IBaseCtl control, and Init is
    ''' called on every IBaseCtl once the rings exist.
    ''' </summary>
    Public Sub InitCtl()
        Dim iGrp As Integer
        Dim sTabidx As String
        Dim oWkAll As New Dictionary(Of Integer, SortedList(Of String, List(Of Control)))
        Dim oWk2 As List(Of Control)
        Dim oWkCtls As New List(Of Control)
        Dim oWk As Control
        Dim oWk2L As SortedList(Of String, List(Of Control))


        For Each oCtl As Control In Me.GetAllControls(Nothing)
            If TypeOf oCtl Is IBaseCtl_Movefocusnext Then
                oWkCtls.Add(oCtl)
                Me.SetTabIndex(oCtl)
            End If
        Next oCtl

        For Each oCtl As Control In oWkCtls
            iGrp = CType(oCtl, IBaseCtl_Movefocusnext).iGroup
            sTabidx = CType(oCtl, IBaseCtl_Movefocusnext).sTabIndex
            If oWkAll.ContainsKey(iGrp) Then
                oWk2L = oWkAll(iGrp)
            Else
                oWk2L = New SortedList(Of String, List(Of Control))
                oWkAll.Add(iGrp, oWk2L)
            End If
            If oWk2L.ContainsKey(sTabidx) Then
                oWk2 = oWk2L(sTabidx)
            Else
                oWk2 = New List(Of Control)
                oWk2L.Add(sTabidx, oWk2)
            End If

            oWk2.Add(oCtl)
        Next oCtl

        Dim iTmp As Integer
        For Each oStru As KeyValuePair(Of Integer, SortedList(Of String, List(Of Control))) In oWkAll
            oWk2L = oStru.Value
            oWk2 = New List(Of Control)
            iGrp = oStru.Key
            For Each oPair As KeyValuePair(Of String, List(Of Control)) In oWk2L
                For Each oCtl As Control In oPair.Value
                    oWk2.Add(oCtl)
                Next oCtl
            Next

            ' Example: a group ordered A, B, C links A to B, B to C and C back to A; a one-control
            ' group links the control to itself.
            For iTmp = 0 To oWk2.Count - 1
                If iTmp < oWk2.Count - 1 Then
                    oWk = oWk2(iTmp + 1)
                Else
                    oWk = oWk2(0)
                End If
                CType(oWk2(iTmp), IBaseCtl_Movefocusnext).oNextCtl = oWk
            Next iTmp
        Next oStru


        For Each oCtl As Control In Me.GetAllControls(Nothing)
            ' Moving focus onto a control whose CausesValidation is off raises no Validating on
            ' the control being left, so only IBaseCtl targets trigger validation.
            If Not TypeOf oCtl Is IBaseCtl Then
                oCtl.CausesValidation = False
            End If
        Next oCtl

        For Each oCtl As Control In Me.GetAllControls(Nothing)
            If TypeOf oCtl Is IBaseCtl Then
                Dim iBase As IBaseCtl = oCtl
                iBase.Init()
            End If
        Next oCtl
        Debug.Print("")
    End Sub
    ''' <summary>
    ''' Handles mouse clicks on function buttons, using the sender's position in oCol as the
    ''' function number. It has no iCheckFuncIDs loop, because the click itself moves focus to the
    ''' button.
    ''' </summary>
    Private Sub cmdF_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim iNum As Integer

        ' A sender that is not in oCol ends the handler with no action.
        If Me.oCmdF.oCol.IndexOf(sender) < 0 Then Exit Sub
        iNum = Me.oCmdF.oCol.IndexOf(sender)
        If IsNothing(Me.oCmdF(iNum)) Then Exit Sub
        If Not Me.oCmdF(iNum).Enabled Then Exit Sub


        If Not IsNothing(Me.oCmdfs) Then
            Me.oCmdfs(iNum).oFKFunc.Invoke()
        End If

        OnFunckeyClick(iNum)
    End Sub

    ''' <summary>
    ''' Sizes the form to the working area of the screen that holds it and leaves its location
    ''' unchanged.
    ''' </summary>
    Public Sub ScreenExpand()
        Me.Height = System.Windows.Forms.Screen.GetWorkingArea(Me).Height
        Me.Width = System.Windows.Forms.Screen.GetWorkingArea(Me).Width
    End Sub

    Public Enum enum_MoveCenter : Yes = 0 : No = 1 : End Enum
    ''' <summary>
    ''' Scale factors are the device size over the 1024x768 design. A 1280-wide, 1024-high screen
    ''' gives 1.25 and about 1.333, so a control at X 100 with width 200 becomes X 125 with width
    ''' 250. Only the width is compared with the design, so a matching width skips all scaling
    ''' whatever the height.
    ''' </summary>
    Public Sub ScreenSizeInit(Optional ByRef bMoveCenter As enum_MoveCenter = enum_MoveCenter.No)
        ' With On Error Resume Next, any step that fails is passed over and the next statement
        ' runs.
        On Error Resume Next
        Dim oCtl As Control
        Dim oDeviceInfo As CApp.CApp_ScnDeviceInfo
        oDeviceInfo = CApp.GetDeviceCaps

        Dim dDX = oDeviceInfo.DX / pC_iDesignSize_H
        Dim dDY = oDeviceInfo.DY / pC_iDesignSize_V

        If oDeviceInfo.DX = pC_iDesignSize_H Then
            Exit Sub
        End If

        Me.Width = Me.Width * dDX
        Me.Height = Me.Height * dDY

        Dim oRect As Drawing.Rectangle
        Dim dFont As Single
        Dim oFont As Drawing.Font
        ' Only direct children of the form are moved and sized here; controls inside containers
        ' keep their bounds within the container.
        For Each oCtl In Me.Controls
            oRect = oCtl.Bounds
            oRect.X = oRect.X * dDX
            oRect.Y = oRect.Y * dDY
            oRect.Width = oRect.Width * dDX
            oRect.Height = oRect.Height * dDY
            oCtl.Bounds = oRect

            ' Fonts scale by the horizontal factor only; labels, scroll bars and picture boxes
            ' keep their font.
            If Not (TypeOf oCtl Is System.Windows.Forms.Label Or TypeOf oCtl Is System.Windows.Forms.VScrollBar Or TypeOf oCtl Is System.Windows.Forms.HScrollBar _
                 Or TypeOf oCtl Is System.Windows.Forms.PictureBox Or TypeOf oCtl Is System.Windows.Forms.Label _
                 ) Then

                oFont = oCtl.Font
                dFont = oFont.SizeInPoints * dDX
                oCtl.Font = New Drawing.Font(oFont.Name, dFont, oFont.Style, oFont.Unit)

            End If

        Next

        If bMoveCenter = enum_MoveCenter.Yes Then
            Me.ScreenMoveCenter()
        End If

    End Sub
    ''' <summary>
    ''' Centres the form on the working area reported by SystemInformation and keeps its size. A
    ''' 1280-wide area and a 1000-wide form give X 140. The division result is rounded when it is
    ''' stored in the Integer.
    ''' </summary>
    Public Sub ScreenMoveCenter()
        Dim iPX, iPY As Integer
        Dim oRect As Drawing.Rectangle

        oRect = Me.Bounds
        iPX = (System.Windows.Forms.SystemInformation.WorkingArea.Width - Me.Width) / 2
        iPY = (System.Windows.Forms.SystemInformation.WorkingArea.Height - Me.Height) / 2
        Me.SetBounds(iPX, iPY, 0, 0, Windows.Forms.BoundsSpecified.Location)
    End Sub

    Public Enum enum_LockCtl : Lock = 0 : UnLock = 1 : End Enum
    ''' <summary>
    ''' Sets Lock on members that implement IBaseCtl_Lock and skips other controls.
    ''' </summary>
    Public Sub CtlsLock(ByRef wCtls As ICollection(Of Control), ByVal wLockMode As enum_LockCtl)
        For Each oCtl As Control In wCtls
            If TypeOf oCtl Is IBaseCtl_Lock Then
                If wLockMode = enum_LockCtl.Lock Then
                    CType(oCtl, IBaseCtl_Lock).Lock = True
                Else
                    CType(oCtl, IBaseCtl_Lock).Lock = False
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Because KeyPreview is on, setting e.Handled here keeps the character out of the focused
    ''' control. Backspace leaves at once, before filtering, focus moves and the base handler.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim sSelectStr As String

        With e
            If .KeyChar = ControlChars.Back Then Exit Sub
        End With

        ' Filtering applies only to IBaseCtl_KeypressCtrl controls and never to Enter, which is
        ' left for the focus-move code below. The attribute's sFormatting decides whether signs
        ' and dots are allowed.
        If TypeOf Me.ActiveControl Is IBaseCtl_KeypressCtrl And e.KeyChar <> ControlChars.Cr Then
            Dim oCtl As IBaseCtl_KeypressCtrl
            oCtl = CType(Me.ActiveControl, IBaseCtl_KeypressCtrl)
            Dim oAtr As IBaseCtl_Attribute = oCtl
            Dim sTmp As String = oAtr.oAttribute.sFormatting
            Dim iNumDot, iNumRDot, iNumLength As Integer
            Dim iMemberDot, iMemberLength As Integer
            Dim sMemberTmp As String

            Select Case oCtl.eType
                Case Is = enum_CBaseCtl_StrType.NumCD, enum_CBaseCtl_StrType.Date_enum, enum_CBaseCtl_StrType.EDate
                    sSelectStr = "0123456789"
                    If InStr(sTmp, "-") <> 0 Then sSelectStr += "-"

                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                Case Is = enum_CBaseCtl_StrType.Num
                    sSelectStr = "0123456789"
                    If InStr(sTmp, "-") <> 0 Then sSelectStr += "-"
                    If InStr(sTmp, ".") <> 0 Then sSelectStr += "."

                    ' sMemberTmp is the current text with the selection removed, which is what the
                    ' typed character will join; the length checks below use it.
                    If oCtl.SelectionLength > 0 Then
                        If oCtl.SelectionStart = 0 Then
                            sMemberTmp = Microsoft.VisualBasic.Right(oCtl.Text, Microsoft.VisualBasic.Len(oCtl.Text) - oCtl.SelectionLength)
                        Else
                            sMemberTmp = Microsoft.VisualBasic.Left(oCtl.Text, oCtl.SelectionStart) & Microsoft.VisualBasic.Right(oCtl.Text, Microsoft.VisualBasic.Len(oCtl.Text) - oCtl.SelectionStart - oCtl.SelectionLength)
                        End If
                    Else
                        sMemberTmp = oCtl.Text
                    End If

                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                    ' With the caret at the start and a sign already present, any key is refused,
                    ' so nothing can be typed before the minus.
                    If oCtl.SelectionStart = 0 And InStr(sMemberTmp, "-") <> 0 Then
                        e.Handled = True
                    End If

                    ' A minus is accepted only at position 0, and only when the text has none.
                    If e.KeyChar = "-" And (oCtl.SelectionStart <> 0 Or InStr(sMemberTmp, "-") <> 0) Then
                        e.Handled = True
                    End If

                    ' A first dot jumps past the length checks to the label "here", and a second
                    ' dot is refused.
                    If e.KeyChar = "." Then
                        If InStr(sMemberTmp, ".") = 0 Then
                            GoTo here
                        Else
                            e.Handled = True
                            GoTo here
                        End If
                    End If

                    ' Example: if Str.RmSym(sTmp) yields "-###.##" and the text has no sign yet,
                    ' iNumDot is 5 - 1 - 1 = 3 and iNumRDot is 7 - 5 = 2. So "123" refuses a
                    ' fourth integer digit, while "123.4" with the caret after the dot still takes
                    ' one more decimal.
                    If InStr(sTmp, ".") <> 0 Then

                        iNumDot = InStr(Str.RmSym(sTmp), ".") - 1

                        ' The sign slot in the format is counted only when the text already
                        ' carries a minus, so the number of digits allowed is the same either way.
                        If InStr(Str.RmSym(sTmp), "-") <> 0 And InStr(sMemberTmp, "-") = 0 Then iNumDot -= 1

                        iNumRDot = Str.RmSym(sTmp).Len - InStr(Str.RmSym(sTmp), ".")

                        iMemberDot = InStr(sMemberTmp, ".")
                        If iMemberDot <> 0 Then
                            iMemberLength = iMemberDot - 1
                        Else
                            iMemberLength = Microsoft.VisualBasic.Len(sMemberTmp)
                        End If

                        If iMemberDot <> 0 Then
                            iNumLength = Microsoft.VisualBasic.Len(sMemberTmp) - iMemberDot
                        Else
                            iNumLength = 0
                        End If

                        ' When the caret is before the dot, or there is no dot, the key counts
                        ' toward the integer part; otherwise the decimal part's length is checked.
                        If (oCtl.SelectionStart < iMemberDot And iMemberDot <> 0) Or iMemberDot = 0 Then
                            If iMemberLength >= iNumDot And Not e.KeyChar = ControlChars.Back Then
                                e.Handled = True
                            End If
                        Else
                            If iNumLength >= iNumRDot And Not e.KeyChar = ControlChars.Back Then
                                e.Handled = True
                            End If
                        End If

                    Else
                        ' Without a dot in the format, the whole RmSym length caps the text, less
                        ' the sign slot while no minus is present.
                        iNumDot = Str.RmSym(sTmp).Len

                        If InStr(Str.RmSym(sTmp), "-") <> 0 And InStr(sMemberTmp, "-") = 0 Then iNumDot -= 1

                        iMemberLength = Microsoft.VisualBasic.Len(sMemberTmp)
                        If iMemberLength >= iNumDot And Not e.KeyChar = ControlChars.Back Then
                            e.Handled = True
                        End If
                    End If

                ' UpperAlphabet accepts the same digits and both letter cases as LowerAlphabet; no
                ' case conversion happens here.
                Case Is = enum_CBaseCtl_StrType.UpperAlphabet
                    sSelectStr = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                Case Is = enum_CBaseCtl_StrType.LowerAlphabet
                    sSelectStr = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                ' All skips filtering and goes straight to the Enter handling.
                Case Is = enum_CBaseCtl_StrType.All
                    GoTo here

                Case Is = enum_CBaseCtl_StrType.Hankaku
                    sSelectStr = "0123456789"                                                               '数字
                    sSelectStr = sSelectStr & "ABCDEFGHIJKLMNOPQRSTUVWXYZ"                                  '半角英字大文字
                    sSelectStr = sSelectStr & "abcdefghijklmnopqrstuvwxyz"                                  '半角英字小文字
                    sSelectStr = sSelectStr & "ｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾗﾘﾙﾚﾛﾖﾜｦﾝ"      '半角カナ五十音
                    sSelectStr = sSelectStr & "ｧｨｩｪｫｬｭｮｯｰﾞﾟ-^\!#$%&()=~|@[`{;:]+*},./<>?_ "               '半角記号
                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                Case Is = enum_CBaseCtl_StrType.Zenkaku
                    sSelectStr = "０１２３４５６７８９"                                                                     '全角数字
                    sSelectStr = sSelectStr & "ＡＢＣＤＥＦＧＨＩＪＫＬＭＮＯＰＱＲＳＴＵＶＷＸＹＺ"                             '全角英大字
                    sSelectStr = sSelectStr & "ａｂｃｄｅｆｇｈｉｊｋｌｍｎｏｐｑｒｓｔｕｖｗｘｙｚ"                                 '全角英小字
                    sSelectStr = sSelectStr & "アイウエオカキクケコサシスセソタチツテトナニヌネノハヒフヘホマミムメモヤユヨラリルレロワヲン"              '全平カタカナ五十音
                    sSelectStr = sSelectStr & "あいうえおかきくけこさしすせそたちつてとなにぬねのはひふへほまみむめもやらりるれろゆよわをん"       '全平ひらがな五十音
                    sSelectStr = sSelectStr & "がぎぐげござじずぜぞだぢづでどばびぶべぼぱぴぷぺぽ"                        '全平ひらがなダクテン付き文字
                    sSelectStr = sSelectStr & "ガギグゲゴザジズゼゾダヂヅデドバビブベボパピプペポ"                        '全平カタカナダクテン付き文字
                    sSelectStr = sSelectStr & "ァィゥェォャュョッー゛゜　"                                                 '全平カタカナ小文字
                    sSelectStr = sSelectStr & "ぁぃぅぇぉゃゅょっ"                                                           '全平ひらがな小文字
                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                Case Is = enum_CBaseCtl_StrType.AlphabetSymbol
                    sSelectStr = "0123456789"                                   '数字
                    sSelectStr = sSelectStr & "ABCDEFGHIJKLMNOPQRSTUVWXYZ"      '半角英字大文字
                    sSelectStr = sSelectStr & "abcdefghijklmnopqrstuvwxyz"      '半角英字小文字
                    sSelectStr = sSelectStr & "-^\!#$%&()=~|@[`{;:]+*},./<>?_ " '半角記号
                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True

                ' Any other type takes its allowed characters from the attribute's sInputChars.
                Case Else
                    sSelectStr = oAtr.oAttribute.sInputChars
                    If InStr(sSelectStr, e.KeyChar) = 0 Then e.Handled = True
            End Select
        End If
here:
        ' Enter in a multiline TextBox leaves here so the control receives the new line; no focus
        ' move happens and the base handler is not called.
        If e.KeyChar = ControlChars.Cr AndAlso TypeOf Me.ActiveControl Is TextBox Then
            If CType(Me.ActiveControl, TextBox).Multiline Then
                Exit Sub
            End If
        End If


        ' Enter on a focus-chain control walks the oNextCtl ring built in InitCtl and focuses the
        ' first control that is both Enabled and Visible.
        If e.KeyChar = ControlChars.Cr And TypeOf Me.ActiveControl Is IBaseCtl_Movefocusnext Then
            Dim oCtl As IBaseCtl_Movefocusnext
            oCtl = Me.ActiveControl

            Do While True
                If oCtl.oNextCtl.Enabled And oCtl.oNextCtl.Visible Then
                    oCtl.oNextCtl.Focus()
                    Exit Do
                Else
                    oCtl = oCtl.oNextCtl
                End If
            Loop
        End If
        MyBase.OnKeyPress(e)
    End Sub
    ''' <summary>
    ''' Saves the control's original colours into oAtr, gives Num controls whose sFormatting IsSP
    ''' the default "-#,###", and works out the maximum length. The default is written to the
    ''' control's own oAttribute, while the length rule reads oAtr.sFormatting.
    ''' </summary>
    Public Shared Sub setAttribute(ByRef oSrc As Control, ByRef oAtr As CBaseCtl_CtlAttribute)
        oAtr.oOrgBColor = oSrc.BackColor
        oAtr.oOrgFColor = oSrc.ForeColor
        If TypeOf oSrc Is IBaseCtl_KeypressCtrl Then
            If DirectCast(oSrc, IBaseCtl_KeypressCtrl).eType = enum_CBaseCtl_StrType.Num _
                 And DirectCast(oSrc, IBaseCtl_KeypressCtrl).oAttribute.sFormatting.IsSP Then

                DirectCast(oSrc, IBaseCtl_KeypressCtrl).oAttribute.sFormatting = "-#,###"
            End If
        End If
        If TypeOf oSrc Is GalriVik.CTextBox Then
            ' When there is a format and MaxLength is still 0, MaxLength becomes the RmSym length
            ' of the format. Otherwise oAtr copies the control's existing MaxLength, so a limit
            ' set in the designer wins.
            If Not oAtr.sFormatting.IsSP And (CType(oSrc, GalriVik.CTextBox).MaxLength = 0) Then
                oAtr.iMaxLength = oAtr.sFormatting.RmSym().Len
                CType(oSrc, GalriVik.CTextBox).MaxLength = oAtr.iMaxLength
            Else
                oAtr.iMaxLength = CType(oSrc, GalriVik.CTextBox).MaxLength
            End If

        ElseIf TypeOf oSrc Is GalriVik.CComboBox Then
            If Not oAtr.sFormatting.IsSP And (CType(oSrc, GalriVik.CComboBox).MaxLength = 0) Then
                oAtr.iMaxLength = oAtr.sFormatting.RmSym().Len
                CType(oSrc, GalriVik.CComboBox).MaxLength = oAtr.iMaxLength
            Else
                oAtr.iMaxLength = CType(oSrc, GalriVik.CComboBox).MaxLength
            End If

        ElseIf TypeOf oSrc Is GalriVik.CLabel Then
        End If
    End Sub
    ''' <summary>
    ''' Character n of sSrc enables button n when it is "1" and disables it otherwise, so
    ''' "110000000001" enables F1, F2 and F12. Positions past the end of a shorter string read as
    ''' "", which disables the button.
    ''' </summary>
    Public Sub EnableFKButton(ByRef sSrc As String)
        Dim iCnt As Short
        For iCnt = 1 To 12
            ' A key without its button on the form is skipped, as setFK does.
            If IsNothing(Me.oCmdF(iCnt)) Then Continue For
            If Mid(sSrc, iCnt, 1) = "1" Then
                Me.oCmdF(iCnt).Enabled = True
            Else
                Me.oCmdF(iCnt).Enabled = False
            End If
        Next iCnt
    End Sub
    ''' <summary>
    ''' Restores the normal window state and moves the form to the top-left corner; its size is kept
    ''' because only Location is specified.
    ''' </summary>
    Public Sub WinInit()
        Me.WindowState = Windows.Forms.FormWindowState.Normal
        Me.SetBounds(0, 0, 0, 0, Windows.Forms.BoundsSpecified.Location)
    End Sub

    ''' <summary>
    ''' Created on first read, so OnKeyDown and Init can use it without any prior setup.
    ''' </summary>
    Public Property oESkip() As CEskip
        Get
            If IsNothing(p_oESkip) Then p_oESkip = New CEskip
            Return p_oESkip
        End Get
        Set(ByVal Value As CEskip)
            p_oESkip = Value
        End Set
    End Property

    ''' <summary>
    ''' Created on first read with AlwaysBlink, so error icons keep blinking while they are shown.
    ''' </summary>
    Public Property oErrorProvider() As System.Windows.Forms.ErrorProvider
        Get
            If IsNothing(p_oErrorProvider) Then
                p_oErrorProvider = New System.Windows.Forms.ErrorProvider
                p_oErrorProvider.BlinkStyle = Windows.Forms.ErrorBlinkStyle.AlwaysBlink
            End If
            Return p_oErrorProvider
        End Get
        Set(ByVal Value As System.Windows.Forms.ErrorProvider)
            p_oErrorProvider = Value
        End Set
    End Property

    Public Property oToolTip() As System.Windows.Forms.ToolTip
        Get
            Return p_oToolTip
        End Get
        Set(ByVal Value As System.Windows.Forms.ToolTip)
            p_oToolTip = Value
        End Set
    End Property
    ''' <summary>
    ''' The tip shown is the control's sBufferValue at the time of the call; a later change to that
    ''' value needs another call.
    ''' </summary>
    Public Sub setToolTip(ByVal oCtl As Control)
        If TypeOf oCtl Is IBaseCtl Then
            Me.oToolTip.SetToolTip(oCtl, CType(oCtl, IBaseCtl).sBufferValue)
        End If
    End Sub

    ''' <summary>
    ''' Places the error icon at the control's middle left. The padding of -17 pulls the icon 17
    ''' pixels toward the control, so it overlaps the control's left edge instead of sitting beside
    ''' it.
    ''' </summary>
    Public Sub setErr(ByVal oCtl As Control, ByVal sMsg As String)

        Me.oErrorProvider.SetIconAlignment(oCtl, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.oErrorProvider.SetIconPadding(oCtl, -17)
        Me.oErrorProvider.SetError(oCtl, sMsg)
    End Sub

    ''' <summary>
    ''' Raised with the function number for both keys and clicks, after any oCmdfs action has run.
    ''' </summary>
    Public Event evt_FunckeyClick(ByVal sender As CForm, ByVal iIndex As Integer)
    Public Sub OnFunckeyClick(ByVal iIndex As Integer)
        RaiseEvent evt_FunckeyClick(Me, iIndex)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Init is skipped in the designer, so button collection, focus rings and control Init
        ' happen only at run time.
        If Me.Site IsNot Nothing AndAlso Me.Site.DesignMode Then Return
        Init()

        MyBase.OnLoad(e)

    End Sub

    Public Property oCmdfs() As CCmdfs
        Get
            Return p_oCmdfs
        End Get
        Set(ByVal Value As CCmdfs)
            p_oCmdfs = Value
        End Set
    End Property

    ''' <summary>
    ''' Every function button is first disabled and its sBufferValue cleared. Then each CCmdf in the
    ''' list enables and labels the button at its iID and stores that button in its oCtl. Each
    ''' listed iID needs a button on the form, because oCmdF(iID) is used directly.
    ''' </summary>
    Public Sub setFK(ByVal woCmdfs As CCmdfs)

        Me.oCmdfs = woCmdfs

        Dim oCtl As IBaseCtl
        For Each oCtl In Me.oCmdF.oControls
            If Not IsNothing(oCtl) Then
                oCtl.Enabled = False
                oCtl.sBufferValue = ""
            End If
        Next oCtl


        For Each oCmdfItem As CCmdf In Me.oCmdfs.oCmdfs
            Me.oCmdF(oCmdfItem.iID).Text = oCmdfItem.sFKName
            Me.oCmdF(oCmdfItem.iID).Enabled = True
            oCmdfItem.oCtl = Me.oCmdF(oCmdfItem.iID)
        Next
    End Sub

    ''' <summary>
    ''' Holds the last validating function button found by Init.
    ''' </summary>
    Public Property oCheckCtl() As IBaseCtl
        Get
            Return p_oCheckCtl
        End Get
        Set(ByVal Value As IBaseCtl)
            p_oCheckCtl = Value
        End Set
    End Property

    Public Delegate Sub del_ESkip_GetCheckFunc(ByVal wo_sFuncnum() As Integer)
    Public Delegate Function del_Eskip_IsError() As Boolean
End Class
