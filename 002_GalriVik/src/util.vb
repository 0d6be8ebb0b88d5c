Option Strict On

Imports System
Imports System.Configuration  '追加

''' <summary>
''' ＥＮＵＭの名前を取得するサブルーチン
''' </summary>
''' <remarks></remarks>
Public Class CEnum
    ''' <summary>
    ''' Reverse lookup from a value to its enum member name. It scans the public static fields and
    ''' returns the first one whose value converts to wi, or "" when none match. For enum_DBType and
    ''' 1 the result is "PostgreSQL". With duplicate values, the first field in GetFields order
    ''' wins.
    ''' </summary>
    Public Shared Function getMemberName(ByVal we As System.Type, ByVal wi As Integer) As String

        ' Reading a static field ignores the instance argument, so obj only fills the GetValue
        ' parameter.
        Dim obj As Object = Activator.CreateInstance(we)
        'フィールド情報を取得

        Dim Field As System.Reflection.FieldInfo
        ' Public plus Static picks out the enum members themselves; the instance field that holds
        ' an enum's value is left out.
        For Each Field In we.GetFields( _
        System.Reflection.BindingFlags.Public Or   _
        System.Reflection.BindingFlags.Static Or   _
           System.Reflection.BindingFlags.GetField)
            If Not wi = CInt(Field.GetValue(obj)) Then
                Continue For
            End If

            'フィールドの名前を取得
            Return Field.Name
        Next Field
        ' Reached when no member has the value wi.
        Return ""
    End Function
End Class
''' <summary>
''' エラー情報クラス
''' </summary>
''' <remarks></remarks>
Public Class CErr

    'タイトル
    Private p_sTitle As Str
    'メッセージ
    Private p_sMsg As Str
    'ログ用(内部変数のためPから始める
    Private p_sDetail As Str

    ''' <summary>
    ''' Title used by every constructor that takes no title.
    ''' </summary>
    Const pC_sDefTitle As String = "エラー情報"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="sTitle">タイトル</param>
    ''' <param name="sMsg">メッセージ</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef sTitle As Str, ByRef sMsg As Str)
        p_sTitle = New Str(sTitle)
        p_sMsg = New Str(sMsg)
        ' SetDetail runs last in each constructor because the detail embeds the message just set.
        ' A later change through Msg does not update Detail.
        SetDetail()
    End Sub
    Public Sub New(ByRef sMsg As Str)
        p_sTitle = New Str(pC_sDefTitle)
        p_sMsg = New Str(sMsg)
        SetDetail()
    End Sub
    Public Sub New(ByRef e As Exception)
        p_sTitle = New Str(pC_sDefTitle)
        ' The exception's stack trace follows its message, wrapped in brackets.
        p_sMsg = New Str(e.Message & vbCrLf & "[" & e.StackTrace & "]")
        SetDetail()
    End Sub
    Public Sub New(ByRef e As Exception, ByRef sMsg As String)
        p_sTitle = New Str(pC_sDefTitle)
        ' The caller's text comes first, then the exception message and the bracketed trace.
        p_sMsg = New Str(sMsg & vbCrLf & e.Message & vbCrLf & "[" & e.StackTrace & "]")
        SetDetail()
    End Sub

    ''' <summary>
    ''' エラーの題
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Title() As String
        Get
            Return p_sTitle.Val
        End Get
        Set(ByVal value As String)
            p_sTitle.Val = value
        End Set
    End Property

    ''' <summary>
    ''' エラーのメッセージ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Msg() As String
        Get
            Return p_sMsg.Val
        End Get
        Set(ByVal value As String)
            p_sMsg.Val = value
        End Set
    End Property

    ''' <summary>
    ''' ログ用の詳細情報
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Detail() As String
        Get
            Return p_sDetail.Val
        End Get
    End Property


    ''' <summary>
    ''' スタックトレース、環境情報の取得
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDetail()

        ' Skipping one frame drops SetDetail itself, so the listed stack starts at the
        ' constructor. True asks for file and line information.
        Const iSkipLevel As Integer = 1

        Dim oST As New System.Diagnostics.StackTrace(iSkipLevel, True)

        p_sDetail = New Str()
        p_sDetail.Add("[メッセージ]")
        p_sDetail.Add(p_sMsg.Val)

        p_sDetail.Add("[環境情報]" & vbCrLf)
        p_sDetail.Add("OS Version:" & CApp.OSVertion & vbCrLf)
        p_sDetail.Add("Computer:" & CApp.ComputerName & vbCrLf)
        p_sDetail.Add("Framework Version:" & CApp.FrameworkVersion & vbCrLf)
        p_sDetail.Add("OS User:" & CApp.OSUser & vbCrLf)

        p_sDetail.Add("[プログラム]" & vbCrLf)
        ' In web mode, ExeName and ExePath give the page path or "Web" rather than an executable.
        p_sDetail.Add(CApp.ExeName & "(" & CApp.ExeVerion & ")" & vbCrLf)
        p_sDetail.Add(CApp.ExePath & vbCrLf)

        p_sDetail.Add("[コールスタック]" & vbCrLf)
        ' Each frame becomes "type(file,line)=method". Without symbol files the file is blank and
        ' the line is 0.
        For Each oSF As System.Diagnostics.StackFrame In oST.GetFrames
            Dim oDeclType As System.Type = oSF.GetMethod.DeclaringType
            ' A method can have no declaring type, so the type name falls back to "" instead of
            ' failing on Nothing.
            Dim sTypeName As String = If(oDeclType Is Nothing, "", oDeclType.FullName)
            p_sDetail.Add(sTypeName & "(" & oSF.GetFileName & "," & oSF.GetFileLineNumber & ")=" & oSF.GetMethod.Name & vbCr)
        Next

    End Sub

    ''' <summary>
    ''' Formats the number and text of the current VB Err object into one trimmed line.
    ''' </summary>
    Private Shared Function GetVBErr() As String
        Dim oEr As New Str
        oEr.Add("VB実行時エラー ")
        oEr.Add("[" & Err.Number & "] ")
        oEr.Add("[" & ErrorToString(Err.Number) & "]")
        Return CStr(oEr.Trim)
    End Function
End Class
