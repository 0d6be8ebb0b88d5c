''' <summary>
''' Modal error dialog filled from a CErr. The constructor copies the CErr's Title, Msg and Detail
''' into the form caption, lblMsg and txtDetail through the properties below. cmdOK closes the form;
''' cmdClipboard copies the detail text followed by operating system, machine, runtime, user and
''' product information.
''' </summary>
Public Class CmnMsgDlg

    Public Sub New()
        InitializeComponent()
    End Sub

    '=========================
    'エラー情報をセットする

    Public Sub New(ByRef oErr As CErr)
        ' Must come first: the setters below write to lblMsg and txtDetail, which exist only after
        ' InitializeComponent.
        Me.New() 'Windows フォーム デザイナのサポートに必要です。

        Me.Title = oErr.Title
        Me.Msg = oErr.Msg
        Me.Detail = oErr.Detail

    End Sub
    Public Property Title() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Public Property Msg() As String
        Get
            Return Me.lblMsg.Text
        End Get
        Set(ByVal Value As String)
            Me.lblMsg.Text = Value
        End Set
    End Property

    Public Property Detail() As String
        Get
            Return Me.txtDetail.Text
        End Get
        Set(ByVal Value As String)
            Me.txtDetail.Text = Value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub cmdClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClipboard.Click
        '--------------------------------
        ' クリップボードにコピー
        Dim sBuff As String = Me.txtDetail.Text & vbCrLf
        sBuff += "==================================================" & vbCrLf
        sBuff += "【環境情報】" & vbCrLf
        sBuff += "OS Version:" & System.Environment.OSVersion.ToString() & vbCrLf
        sBuff += "Computer:" & System.Environment.MachineName & vbCrLf
        sBuff += "Framework Version:" & System.Environment.Version.ToString() & vbCrLf
        sBuff += "OS User:" & System.Environment.UserName & vbCrLf
        sBuff += "【プログラム】" & vbCrLf
        sBuff += "プログラム名:" & System.Windows.Forms.Application.ProductName & " [" & System.Windows.Forms.Application.ProductVersion & "]" & vbCrLf

        ' The True argument keeps the text on the clipboard after the application exits.
        System.Windows.Forms.Clipboard.SetDataObject(sBuff, True)

    End Sub
End Class
