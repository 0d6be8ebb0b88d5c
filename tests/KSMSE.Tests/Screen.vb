Imports System.Reflection

'''<summary>DB 接続（CApp.Init）を一度だけ行い、画面を開いて利用者と同じ操作を送る</summary>
Public Class Screen
    ''' <summary>
    ''' Set only after CApp.Init succeeds, and shared by every test class in the process. A failed
    ''' Init leaves it False, so the next call tries again.
    ''' </summary>
    Private Shared p_bInit As Boolean

    '''<summary>テスト集が実行ファイルとして起動された形にする（CApp.ExeName が起動アセンブリを読むため）</summary>
    Public Shared Sub Main()
    End Sub

    '''<summary>プログラムの起動と同じく DirectClient・PostgreSQL で初期化する</summary>
    Public Shared Sub Entry()
        ' Under a test host the entry assembly is Nothing. Running this assembly, whose Main does
        ' nothing, makes it the entry assembly that ExeName reads.
        If Assembly.GetEntryAssembly() Is Nothing Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(Screen).Assembly.Location)
    End Sub

    Public Shared Sub Init()
        If p_bInit Then Return
        Entry()
        Assert.True(CApp.Init(CApp.enum_SystemID.DirectClient, CApp.enum_DBType.PostgreSQL))
        p_bInit = True
    End Sub

    Public Shared Sub Sql(ByVal wsSql As String)
        Init()
        ' The result of Execute is ignored; a failed setup statement only shows up in later
        ' assertions.
        CApp.DB.Execute(wsSql)
    End Sub

    Public Shared Function Scalar(ByVal wsSql As String) As String
        Init()
        ' Returns Nothing when no record comes back; otherwise the first column of the first
        ' record, as a string.
        If Not CApp.DB.GetRecord(wsSql) Then Return Nothing
        Return CApp.DB(0).Str
    End Function

    '''<summary>表示中のダイアログ（MsgBox・エラー画面）の本文。閉じて記録する</summary>
    Public Shared ReadOnly oDialogs As New List(Of String)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread whenever messages are pumped, including inside
    ''' a modal dialog's own loop. This lets dialogs raised by the code under test be closed while
    ''' that code waits.
    ''' </summary>
    Private Shared ReadOnly p_oTimer As New Timer With {.Interval = 200}

    Shared Sub New()
        ' The tick handler is attached once, in the shared constructor.
        AddHandler p_oTimer.Tick, AddressOf CloseDialogs
    End Sub

    '''<summary>次に開いたダイアログで一度だけ行う操作（なければ閉じるだけ）</summary>
    Public Shared oOnDialog As Action(Of Form)

    Private Shared Sub CloseDialogs(sender As Object, e As EventArgs)
        ' OpenForms is copied to a list because closing forms changes the collection while it is
        ' being walked.
        For Each oFrm As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' Only modal forms are handled; screens opened with Show are left alone.
            If Not oFrm.Modal Then Continue For
            If oOnDialog IsNot Nothing Then
                Dim oAct = oOnDialog
                ' The action is cleared before it runs so it applies to one dialog only. That
                ' dialog is neither recorded nor closed here.
                oOnDialog = Nothing
                oAct(oFrm)
                Continue For
            End If
            ' The private msgbox_text field is read when the dialog type has one; otherwise the
            ' texts of its direct child controls are joined with line feeds.
            Dim oField As FieldInfo = oFrm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim sText As String = If(oField Is Nothing, Nothing, CStr(oField.GetValue(oFrm)))
            If sText Is Nothing Then sText = String.Join(vbLf, oFrm.Controls.Cast(Of Control).Select(Function(c) c.Text))
            ' Stored as "title:text", the form the tests look for in oDialogs.
            oDialogs.Add(oFrm.Text & ":" & sText)
            oFrm.Close()
        Next
    End Sub

    '''<summary>これから出るダイアログを記録して閉じる</summary>
    Public Shared Sub Watch()
        Init()
        ' Cleared at each Watch, so a test sees only the dialogs raised after it starts.
        oDialogs.Clear()
        p_oTimer.Start()
    End Sub

    Public Shared Function Open(Of T As {Form, New})() As T
        Watch()
        Dim oFrm As New T
        oFrm.Show()
        ' Pumps messages so the form's load and show handling has finished before the test uses
        ' it.
        Application.DoEvents()
        Return oFrm
    End Function

    '''<summary>キー操作（F キー・Enter）をフォームのキープレビューへ送る</summary>
    Public Shared Sub Key(ByVal oFrm As Form, ByVal eKey As Keys)
        Dim oArgs As New KeyEventArgs(eKey)
        ' OnKeyDown is called on the form itself, so the form's own KeyDown handlers run rather
        ' than the focused control's. Enter also gets a KeyPress with character 13.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oFrm, {oArgs})
        If eKey = Keys.Enter Then
            GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oFrm, {New KeyPressEventArgs(ChrW(13))})
        End If
        ' Pumps the focus changes and messages queued by the key handlers before the test checks
        ' their results.
        Application.DoEvents()
    End Sub

    '''<summary>フォームの非公開メンバー（明細配列など）</summary>
    Public Shared Function Member(ByVal oFrm As Object, ByVal sName As String) As Object
        ' Looks up a property, not a field, public or not. A missing name returns Nothing from
        ' GetProperty, and GetValue then throws.
        Return oFrm.GetType().GetProperty(sName, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).GetValue(oFrm)
    End Function
End Class
