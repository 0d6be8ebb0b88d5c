' Wraps a StringBuilder and offers VB-style string helpers: Shift-JIS byte counting and slicing,
' half-width/full-width and kana conversion, numeric parsing, SQL literal quoting, regex search,
' and operators that mix Str with String. Reading Val always trims the text, while Len, the shared
' Trim, the conversion to String and InStr on Me read the raw builder, so results can differ by
' surrounding spaces. Most instance methods pass Val to the Shared form, and several (MidB, LeftB,
' RightB, W2H, HK2WK, RmSym and others) store the result back and return Me so calls chain. The
' implicit String/Str conversions let the Shared methods take either type.
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Object

Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices.Marshal
'!個別クラスSTR
Public Class Str

    Private p_sVal As StringBuilder

#Region "定数"
    ''' <summary>
    ''' Only the builder's starting capacity; longer text still fits because the builder grows.
    ''' </summary>
    Private Const pC_sBufferSize As Integer = 200
#End Region

#Region "コンストラクタ"

    Public Sub New()
        MyBase.New()
        p_sVal = New StringBuilder("", pC_sBufferSize)
    End Sub

    Public Sub New(ByVal wi_sStr As String)
        MyBase.New()
        p_sVal = New StringBuilder(wi_sStr, pC_sBufferSize)
    End Sub

    ''' <summary>
    ''' Copies the other Str's trimmed Val, so surrounding spaces in the source are not carried
    ''' over; Nothing gives an empty Str.
    ''' </summary>
    Public Sub New(ByVal wi_oStr As Str)
        MyBase.New()
        If IsNothing(wi_oStr) Then
            p_sVal = New StringBuilder("", pC_sBufferSize)
        Else
            p_sVal = New StringBuilder(wi_oStr.Val, pC_sBufferSize)
        End If
    End Sub

#End Region

#Region "プロパティ:値"
    Public Property Val() As String
        Get
            Return Trim(p_sVal.ToString())
        End Get
        Set(ByVal Value As String)
            ' Each assignment replaces the builder, so text appended earlier with Add is
            ' discarded.
            p_sVal = New StringBuilder(Value, pC_sBufferSize)

        End Set
    End Property
    ''' <summary>
    ''' Nothing and DBNull become empty text, and other values are converted to String and trimmed,
    ''' so a database field can be assigned directly.
    ''' </summary>
    Public WriteOnly Property NVal() As Object
        Set(ByVal Value As Object)
            Val = Nz(Value)
        End Set
    End Property

    ''' <summary>
    ''' Like NVal but keeps surrounding spaces in the builder. They still vanish when Val is read
    ''' and survive only through Len or the conversion to String.
    ''' </summary>
    Public WriteOnly Property NWithSPVal() As Object
        Set(ByVal Value As Object)
            Val = NzWithSP(Value)
        End Set
    End Property
#End Region

#Region "Public関数:バイト数で返す"
    Public Overloads Function LenB() As Integer
        Return LenB(Val)
    End Function
#End Region
#Region "Public Shared関数:バイト数で返す"
    ''' <summary>
    ''' Counts bytes in Shift-JIS: ASCII and half-width katakana take one byte and full-width
    ''' characters two, so "ｱア" counts 3. The instance form counts the trimmed Val.
    ''' </summary>
    Public Overloads Shared Function LenB(ByVal wi_sStr As Str) As Integer
        Return System.Text.Encoding.GetEncoding("Shift-JIS").GetByteCount(wi_sStr)
    End Function
#End Region

#Region "Public関数:バイト数指定で文字列取得"
    Public Overloads Function MidB(ByVal iStart As Integer, Optional ByVal iByteSize As Integer = -1) As Str
        Val = MidB(Val, iStart, iByteSize)
        Return Me
    End Function
#End Region
#Region "Public Shared関数:バイト数指定で文字列取得"
    ''' <summary>
    ''' Cuts by 1-based byte position in the Shift-JIS bytes. With iByteSize left at -1 the slice
    ''' runs to the end: "アイ" has 4 bytes, so MidB(x, 3) takes 4 - 3 + 1 = 2 bytes and gives "イ". A
    ''' range running past the last byte makes GetString throw.
    ''' </summary>
    Public Overloads Shared Function MidB(ByVal stTarget As Str, ByVal iStart As Integer _
                                        , Optional ByVal iByteSize As Integer = -1) As Str
        Dim oEnc As System.Text.Encoding
        Dim btTarget() As Byte

        oEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
        btTarget = oEnc.GetBytes(stTarget)

        If iByteSize = -1 Then
            iByteSize = btTarget.Length - iStart + 1
        End If
        Return oEnc.GetString(btTarget, iStart - 1, iByteSize)
    End Function
#End Region

#Region "Public関数:指定バイト数分取得"
    Public Overloads Function LeftB(ByVal iByteSize As Integer) As Str
        Val = LeftB(Val, iByteSize)
        Return Me
    End Function
#End Region
#Region "Public Shared関数:指定バイト数分取得"
    Public Overloads Shared Function LeftB(ByVal stTarget As Str, ByVal iByteSize As Integer) As Str
        Return MidB(stTarget, 1, iByteSize)
    End Function
#End Region

#Region "Public関数:指定バイト数分後ろから取得"
    Public Overloads Function RightB(ByVal iByteSize As Integer) As Str
        Val = RightB(Val, iByteSize)
        Return Me
    End Function
#End Region
#Region "Public Shared関数:指定バイト数分後ろから取得"
    ''' <summary>
    ''' Takes the last iByteSize bytes: "アイA" has 5 bytes, so RightB(x, 3) starts at byte index 2
    ''' and gives "イA".
    ''' </summary>
    Public Overloads Shared Function RightB(ByVal stTarget As Str, ByVal iByteSize As Integer) As Str
        Dim oEnc As System.Text.Encoding
        Dim btTarget() As Byte

        oEnc = System.Text.Encoding.GetEncoding("Shift_JIS")
        btTarget = oEnc.GetBytes(stTarget)

        Return oEnc.GetString(btTarget, btTarget.Length - iByteSize, iByteSize)
    End Function
#End Region

#Region "Public Shared関数:バイト数で検索"
    Public Overloads Shared Function InStrB(ByVal Start As Integer, ByVal String1 As Str _
                                            , ByVal string2 As Str) As Integer
        Dim iPos As Integer
        Dim stTemp As Str

        ' Start is a character position here; only the returned value is converted to bytes.
        iPos = Strings.InStr(Start, String1, string2, CompareMethod.Binary)
        If iPos = 0 Then
            Return 0
        End If

        stTemp = Left(String1, iPos - 1)
        ' The bytes before the match, plus 1, give a 1-based byte position. For "アA" searching
        ' "A", the character position is 2, the prefix "ア" has 2 bytes in Shift-JIS (as LenB counts)
        ' and the result is 3.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTemp) + 1
    End Function
    '文字列オーバーロード
    Public Overloads Shared Function InStrB(ByVal String1 As Str, ByVal string2 As Str) As Integer
        Return InStrB(1, String1, string2)
    End Function
#End Region

#Region "Public Shared関数:NULLを空文字に変換（前後にスペースをトリムする）"
    ''' <summary>
    ''' Nz trims the result and NzWithSP keeps spaces. Both turn DBNull and Nothing into an empty
    ''' Str, and other values go through CType to String.
    ''' </summary>
    Public Shared Function Nz(ByVal wi_sObj As Object) As Str
        Return NzWithSP(wi_sObj).Trim
    End Function
    Public Shared Function NzWithSP(ByVal wi_sObj As Object) As Str
        If IsDBNull(wi_sObj) Or IsNothing(wi_sObj) Then
            Return New Str("")
        Else
            Return New Str(CType(wi_sObj, String))
        End If
    End Function
#End Region

#Region "Public関数:スペース、空文字、NULLかどうか判定"
    Public Function IsSP() As Boolean
        Return IsSP(Val)
    End Function
#End Region
#Region "Public Shared関数:スペース、空文字、NULLかどうか判定"
    ''' <summary>
    ''' True for Nothing, for empty text or for text that trims to nothing.
    ''' </summary>
    Public Shared Function IsSP(ByVal wi_sStr As Str) As Boolean
        If IsNothing(wi_sStr) Then
            Return True
        End If
        If wi_sStr.Trim.Len = 0 Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Public関数:検索"
    ''' <summary>
    ''' Me converts to its raw, untrimmed text, so positions count any leading spaces; the
    ''' start-position form below searches the trimmed Val instead.
    ''' </summary>
    Public Overloads Function InStr(ByVal sSrc As String) As Integer
        Return InStr(Me, sSrc)
    End Function
#End Region
#Region "Public Shared関数:検索"
    Public Overloads Shared Function InStr(ByVal sSrc As String, ByVal sSearch As String) As Integer
        Return Microsoft.VisualBasic.InStr(sSrc, sSearch)
    End Function
#End Region

#Region "Public関数:検索（指定開始位置から）"
    Public Overloads Function InStr(ByVal wiStart As Integer, ByVal wsSearch As String) As Integer
        Return InStr(wiStart, Val, wsSearch)
    End Function
#End Region
#Region "Public関数:検索（指定開始位置から）"
    Public Overloads Shared Function InStr(ByVal wiStart As Integer, ByVal sSrc As String, ByVal wsSearch As String) As Integer
        Return Microsoft.VisualBasic.InStr(wiStart, sSrc, wsSearch)
    End Function
#End Region

#Region "Public関数:半角スペースを全角スペースに"
    Public Shared Function HSp2WSp(ByVal sSrc As Str) As Str
        Dim iKetu As Integer
        Dim sTemp As Str = New Str
        sTemp = New Str(sSrc)
        Do
            iKetu = sTemp.InStr(" ")
            If iKetu = 0 Then
                Return sTemp
            End If
            sTemp = sTemp.Left(iKetu - 1) & "　" & sTemp.Mid(iKetu + 1, sTemp.Len - iKetu)
        Loop
    End Function
    Public Function HSp2WSp() As Str
        Val = HSp2WSp(Val)
        Return Me
    End Function
#End Region

#Region "Public関数:半角→全角"
    ''' <summary>
    ''' StrConv widens what it can, and then only characters that count two Shift-JIS bytes are
    ''' kept. Anything that stayed one byte is dropped, and "ab1" becomes "ａｂ１".
    ''' </summary>
    Public Shared Function H2W(ByVal w_sBuff As Str) As Str
        Dim w_siCnt As Integer

        Dim W_sTemp1 As Str
        Dim w_sTemp2 As Str
        W_sTemp1 = StrConv(w_sBuff, VbStrConv.Wide)
        w_sTemp2 = Space(0)

        '全角文字の取得 
        For w_siCnt = 1 To W_sTemp1.Len
            If W_sTemp1.Mid(w_siCnt, 1).LenB() = 2 Then
                w_sTemp2 &= W_sTemp1.Mid(w_siCnt, 1)
            End If
        Next

        Return w_sTemp2
    End Function
    Public Function H2W() As Str
        Val = H2W(Val)
        Return Me
    End Function
#End Region

#Region "Public関数：数値に変換"
    Public Overloads Function S2Dbl() As Double
        Return S2Dbl(Val)
    End Function

    ''' <summary>
    ''' RmSym strips commas and slashes first, so "1,234.5" parses as 1234.5. Blank text returns 0,
    ''' and any other text Double.Parse can't read throws.
    ''' </summary>
    Public Overloads Shared Function S2Dbl(ByVal wi_sStr As String) As Double
        Dim w_oStr As New Str(wi_sStr)
        Dim w_dRet As Double
        w_oStr.RmSym()
        If w_oStr.IsSP Then
            Return 0
        Else
            w_dRet = Double.Parse(w_oStr.Val)
            Return w_dRet
        End If
    End Function
    Public Overloads Function N2Dbl(Optional ByVal wi_iDflg As Integer = 0) As Double
        Return N2Dbl(Val, wi_iDflg)

    End Function
    ''' <summary>
    ''' Unlike S2Dbl, the blank check runs before RmSym. The parsed value is rounded half away from
    ''' zero by Num.Round, so "1,234.567" with 2 digits gives 1234.57.
    ''' </summary>
    Public Overloads Shared Function N2Dbl(ByVal wi_sStr As Str, Optional ByVal wi_iDflg As Integer = 0) As Double
        Dim w_oStr As New Str(wi_sStr)
        Dim w_dRet As Double
        If w_oStr.IsSP Then
            Return 0
        Else
            w_oStr.RmSym()
            w_dRet = Double.Parse(w_oStr.Val)
            Return Num.Round(w_dRet, wi_iDflg)
        End If
    End Function
#End Region

#Region "Public関数：String型を、決められた方法でNumeric型へ変換"
    ''' <summary>
    ''' Integer.Parse accepts no decimal point, so "1,000" gives 1000 but "1.5" throws.
    ''' </summary>
    Public Overloads Shared Function S2Int(ByVal sSrc As Str) As Integer
        Dim w_oStr As New Str(sSrc)
        Dim w_iRet As Integer
        w_oStr.RmSym()
        If w_oStr.IsSP Then
            Return 0
        Else
            w_iRet = Integer.Parse(w_oStr.Val)
            Return w_iRet
        End If
    End Function
    Public Overloads Function S2Int() As Integer
        Return S2Int(Me)
    End Function
#End Region

#Region "Public Shared関数：前後の半角スペースを除去"
    Public Overloads Shared Function Trim(ByVal sSrc As Str) As Str
        Return Strings.Trim(sSrc.p_sVal.ToString())
    End Function
    Public Overloads Function Trim() As Str
        Val = Trim(Val)
        Return Me
    End Function
#End Region

#Region "Public関数：コンマを除去する"
    Public Overloads Function RmSym() As Str
        Val = RmSym(Val)

        Return Me
    End Function
#End Region
    ''' <summary>
    ''' Removes every comma, then every slash, searching again from the start after each removal.
    ''' The two halves are joined with Str's &amp; operator, which trims each piece, so "1, 2"
    ''' becomes "12".
    ''' </summary>
    Public Overloads Shared Function RmSym(ByVal wi_sStr As Str) As Str
        Dim w_iKETA As Integer
        Dim w_sBuff As Str
        w_sBuff = New Str
        w_sBuff = Trim(wi_sStr)

        w_iKETA = InStr(w_sBuff, ",")
        Do While w_iKETA > 0
            w_sBuff = New Str(Left(w_sBuff, w_iKETA - 1) & Mid(w_sBuff, w_iKETA + 1))
            w_iKETA = InStr(w_sBuff, ",")
        Loop

        w_iKETA = InStr(w_sBuff, "/")
        Do While w_iKETA > 0
            w_sBuff = New Str(Left(w_sBuff, w_iKETA - 1) & Mid(w_sBuff, w_iKETA + 1))
            w_iKETA = InStr(w_sBuff, "/")
        Loop

        Return w_sBuff
    End Function

#Region "Public関数:全角→半角"
    Public Function W2H() As Str
        Val = W2H(Val)
        Return Me
    End Function
#End Region
#Region "Public関数:全角→半角"
    ''' <summary>
    ''' Reverses H2W: after narrowing, only one-byte characters are kept. Characters with no
    ''' half-width form, such as kanji, are dropped, so "ＡＢ漢" becomes "AB".
    ''' </summary>
    Public Shared Function W2H(ByVal w_sBuff As Str) As Str
        Dim w_siCnt As Integer

        Dim W_sTemp1 As Str
        Dim w_sTemp2 As Str
        W_sTemp1 = StrConv(w_sBuff, VbStrConv.Narrow)
        w_sTemp2 = Space(0)

        '半角文字の取得 
        For w_siCnt = 1 To W_sTemp1.Len
            If LenB(W_sTemp1.Mid(w_siCnt, 1)) = 1 Then
                w_sTemp2 &= W_sTemp1.Mid(w_siCnt, 1)
            End If
        Next

        Return w_sTemp2
    End Function
#End Region

#Region "Public関数:拗音を通常の仮名に変換する"
    Public Function Youon2Normal() As Str
        Val = Youon2Normal(Val)
        Return Me
    End Function
#End Region
#Region "Public関数:拗音を通常の仮名に変換する"
    ''' <summary>
    ''' Each small half-width kana is swapped for the large one at the same index in w_sNormal, so
    ''' "ｷｬ" becomes "ｷﾔ"; the two strings must keep the same length and order. Full-width small
    ''' kana are left alone.
    ''' </summary>
    Public Shared Function Youon2Normal(ByVal wi_sStr As Str) As Str
        Dim w_sYoun As Str = "ｧｨｩｪｫｯｬｭｮ"
        Dim w_iCNT As Integer
        Dim w_iEcPt As Integer
        Dim w_sNormal As Str = "ｱｲｳｴｵﾂﾔﾕﾖ"
        Dim w_sOut As Str

        w_sOut = New Str(wi_sStr)
        For w_iCNT = 1 To w_sOut.Len
            w_iEcPt = InStr(w_sYoun, Mid(w_sOut, w_iCNT, 1))
            If w_iEcPt > 0 Then
                w_sOut = Left(w_sOut, w_iCNT - 1) & Mid(w_sNormal, w_iEcPt, 1) & Mid(w_sOut, w_iCNT + 1)

            End If
        Next
        Return w_sOut
    End Function
#End Region

#Region "Public関数:半角カナを全角カナに"
    Public Function HK2WK() As Str
        Val = HK2WK(Val)
        Return Me
    End Function
#End Region
#Region "Public関数:半角カナを全角カナに"
    ''' <summary>
    ''' Works in two passes over parallel lookup strings. The first merges a voiced or semi-voiced
    ''' mark into the kana before it, giving full-width forms such as バ. The second replaces each
    ''' remaining half-width character with the full-width one at the same index of sZenk.
    ''' </summary>
    Public Shared Function HK2WK(ByVal wi_sStr As Str) As Str
        Dim w_siCnt As Integer                      'カウンタ
        Dim w_siAC As Integer                       'アスキーコード
        Dim w_siKetu As Integer
        Dim w_siRasc As Integer                                '比較結果
        Dim sHAscii As String = ""
        Dim sZAscii As String
        Dim sZenk As String = ""
        Dim sTemp As String
        Dim sText As String
        Dim w_sOut As Str = New Str()

        sTemp = wi_sStr
        w_sOut = wi_sStr
        'アスキーコードの取得 
        sHAscii += "ｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾖﾗﾘﾙﾚﾛﾜｦﾝｧｨｩｪｫｬｭｮｯｰ､｡｢｣･"
        ' Index 1 is the voiced mark and 2 the semi-voiced mark. From 3 on come the bases ｶ to ｿ,
        ' ﾀ to ﾄ and ﾊ to ﾎ. A base's index minus 2 finds its voiced form in sText, and plus 3 its
        ' semi-voiced form, so ﾊ at 18 gives バ at 16 and パ at 21.
        sZAscii = "ﾞﾟｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾊﾋﾌﾍﾎ"
        sZenk += "アイウエオカキクケコサシスセソタチツテトナニヌネノ"
        sZenk += "ハヒフヘホマミムメモヤユヨラリルレロワヲンァィゥェォャュョッー、。「」・"
        sText = "ガギグゲゴザジズゼゾダヂヅデドバビブベボパピプペポ"

        ' w_siKetu tracks how far w_sOut has fallen behind sTemp: each merge turns two characters
        ' into one, so the cut point moves one place left per merge. For "ﾊﾞﾊﾞ" the first merge
        ' gives Left(w_sOut, 0) & "バ" & "ﾊﾞ". The second, with w_siKetu at 3, gives Left(w_sOut,
        ' 1) & "バ" = "ババ".
        w_siKetu = 2
        For w_siCnt = 1 To Len(sTemp)
            'アスキーコードの取得 
            w_siRasc = InStr(sZAscii, Mid(sTemp, w_siCnt, 1))

            ' A mark merges only when it follows one of the base kana listed in sZAscii; any other
            ' mark stays as it is.
            If (w_siRasc > 0 And w_siRasc < 3) AndAlso w_siCnt > 1 AndAlso InStr(sZAscii, Mid(sTemp, w_siCnt - 1, 1)) > 2 Then
                w_siAC = InStr(sZAscii, Mid(sTemp, w_siCnt - 1, 1))
                If w_siRasc = 1 Then    ' 濁点の時 
                    w_sOut = Left(w_sOut, w_siCnt - w_siKetu) & Mid(sText, w_siAC - 2, 1) & Mid(sTemp, w_siCnt + 1)
                Else                    ' 半濁点の時 
                    w_sOut = Left(w_sOut, w_siCnt - w_siKetu) & Mid(sText, w_siAC + 3, 1) & Mid(sTemp, w_siCnt + 1)
                End If
                w_siKetu = w_siKetu + 1
            End If
        Next

        ' Marks left unmerged are not in sHAscii and stay half-width, and full-width characters
        ' are untouched. Each swap keeps the length, so indexes stay aligned with sZenk, and ｱ at
        ' index 1 becomes ア.
        For w_siCnt = 1 To w_sOut.Len
            ' アスキーコード取得 
            w_siRasc = InStr(sHAscii, Mid(w_sOut, w_siCnt, 1))

            If w_siRasc > 0 Then
                w_sOut = Left(w_sOut, w_siCnt - 1) & Mid(sZenk, w_siRasc, 1) & Mid(w_sOut, w_siCnt + 1)
            End If
        Next

        Return w_sOut
    End Function
#End Region

#Region "Public関数:固定長文字になるように左側から抽出する"
    ''' <summary>
    ''' The instance Left, Right and Mid cut the trimmed Val, so positions count from the first
    ''' non-space character.
    ''' </summary>
    Public Overloads Function Left(ByVal wi_ipt As Integer) As Str
        Return Str.Left(Val, wi_ipt)
    End Function
#End Region
#Region "Public Shared関数:固定長文字になるように左側から抽出する"
    Public Overloads Shared Function Left(ByVal sSrc As String, ByVal iLen As Integer) As Str
        Return Strings.Left(sSrc, iLen)
    End Function
#End Region

#Region "Public関数:固定長文字になるように右側から抽出する"
    Public Overloads Function Right(ByVal wi_iPt As Integer) As Str
        Return Right(Val, wi_iPt)
    End Function
#End Region
#Region "Public Shared関数:固定長文字になるように右側から抽出する"
    Public Overloads Shared Function Right(ByVal wIn As String, ByVal wiPt As Integer) As String
        Return Strings.Right(wIn, wiPt)
    End Function
#End Region

#Region "Public関数:固定長文字になるように中間から抽出する"
    ''' <summary>
    ''' A length of -1 means to the end of the text, and a start past the end gives an empty result.
    ''' </summary>
    Public Overloads Function Mid(ByVal wi_iStPt As Integer, Optional ByVal wi_iLen As Integer = -1) As Str
        If wi_iLen = -1 Then
            Return Strings.Mid(Val, wi_iStPt)
        End If
        Return Strings.Mid(Val, wi_iStPt, wi_iLen)
    End Function
#End Region
#Region "Public Shared関数:固定長文字になるように中間から抽出する"
    Public Overloads Shared Function Mid(ByVal sSrc As Str, ByVal wi_iStPt As Integer _
                                    , Optional ByVal wi_iLen As Integer = -1) As Str
        Dim w_sMid As Str = New Str()

        If wi_iLen = -1 Then
            w_sMid.Val = Strings.Mid(sSrc.Val, wi_iStPt)
        Else
            w_sMid.Val = Strings.Mid(sSrc.Val, wi_iStPt, wi_iLen)
        End If

        Return w_sMid
    End Function
#End Region

#Region "Public関数:文字数返す"
    ''' <summary>
    ''' Counts the raw builder, so leading and trailing spaces count here even though Val drops
    ''' them.
    ''' </summary>
    Public Overloads Function Len() As Integer
        Return Strings.Len(p_sVal.ToString)
    End Function
#End Region
#Region "Public Shared関数:文字数返す"
    Public Overloads Shared Function Len(ByVal sSrc As Str) As Integer
        Return Strings.Len(sSrc.p_sVal.ToString)
    End Function
#End Region

#Region "Public Shared関数:半角カナチェック"
    ''' <summary>
    ''' True only when every character is in sHanK: half-width digits, ASCII letters, half-width
    ''' kana and the listed symbols. A space or a quote character makes it False, and empty text
    ''' gives True because the loop never runs.
    ''' </summary>
    Public Overloads Shared Function ChkHK(ByVal w_sBuff As Str) As Boolean
        Dim W_sTemp1 As String
        Dim w_siCnt As Integer
        W_sTemp1 = w_sBuff

        Dim sHanK As String
        sHanK = "0123456789"
        sHanK += "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        sHanK += "abcdefghijklmnopqrstuvwxyz"
        sHanK += "ｱｲｳｴｵｶｷｸｹｺｻｼｽｾｿﾀﾁﾂﾃﾄﾅﾆﾇﾈﾉﾊﾋﾌﾍﾎﾏﾐﾑﾒﾓﾔﾕﾗﾘﾙﾚﾛﾖﾜｦﾝ"
        sHanK += "ｧｨｩｪｫｬｭｮｯｰﾞﾟ-^\!#$%&()=~|@[`{;:]+*},./<>?_｢｣･"

        For w_siCnt = 1 To Len(W_sTemp1)
            If InStr(sHanK, Mid(W_sTemp1, w_siCnt, 1)) = 0 Then
                Return False
            End If
        Next

        Return True
    End Function
    Public Overloads Function ChkHK() As Boolean
        Return ChkHK(Val)
    End Function
#End Region

#Region "Public関数:文字列を付加する"
    ''' <summary>
    ''' Appends the argument's trimmed Val to the raw builder and returns Me, so Me is changed in
    ''' place.
    ''' </summary>
    Public Overridable Function Add(ByVal wi_sStr As Str) As Str
        p_sVal.Append(wi_sStr.Val)
        Return Me
    End Function
#End Region

#Region "Public関数:文字列とCRを付加する"
    Public Function AddwithCr(ByVal sStr As Str) As Str
        p_sVal.Append(sStr.Val & vbCrLf)
        Return Me
    End Function
#End Region

#Region "Public Shared関数:データベース用の文字列に変換する"
    ''' <summary>
    ''' wsBefStr and wsAftStr go inside the quotes as given, without quote doubling, so
    ''' setDBStr("%", "ab", "%") gives '%ab%'.
    ''' </summary>
    Public Overloads Shared Function setDBStr(ByVal wsBefStr As String, ByVal sSrc As Str, Optional ByVal wsAftStr As String = "") As Str
        ' Strings and Strings.Mid, not Str: each step through Str.Val would trim the space just added.
        Dim wsRet As String
        wsRet = ""

        Dim w_iCnt As Integer
        Dim w_sOrg As Str
        w_sOrg = New Str(sSrc)

        For w_iCnt = 1 To w_sOrg.Len
            ' Doubles each single quote: it's becomes 'it''s'. A backslash is kept as it is.
            If Mid(w_sOrg, w_iCnt, 1) = "'" Then
                wsRet = wsRet & Strings.Mid(w_sOrg, w_iCnt, 1) & "'"
            Else
                wsRet &= Strings.Mid(w_sOrg, w_iCnt, 1)
            End If
        Next
        Return "'" & wsBefStr & wsRet & wsAftStr & "'"
    End Function
    Public Overloads Shared Function setDBStr(ByVal sSrc As Str, Optional ByVal wsAftStr As String = "") As Str
        Return setDBStr("", sSrc, wsAftStr)
    End Function
    Public Overloads Function setDBStr() As Str
        Return setDBStr(Me)
    End Function
#End Region

#Region "Public Shared関数:データベース用の文字列に変換する"
    ''' <summary>
    ''' Works on the trimmed Val. Each double quote is doubled and the result is wrapped in double
    ''' quotes, so a"b becomes "a""b".
    ''' </summary>
    Public Shared Function SetDBDblStr(ByVal sSrc As Str) As Str
        Dim w_sOrg As String
        w_sOrg = New Str(sSrc)
        Dim w_sBuff As String
        w_sBuff = New Str(Space(0))

        Dim w_iKETA As Integer
        w_iKETA = InStr(w_sOrg, """")
        Do While w_iKETA > 0
            w_sBuff = w_sBuff & Left(w_sOrg, w_iKETA) & """"
            w_sOrg = Mid(w_sOrg, w_iKETA + 1)
            w_iKETA = InStr(w_sOrg, """")
        Loop
        w_sBuff = w_sBuff & w_sOrg

        Return """" & w_sBuff & """"
    End Function
    Public Function SetDBDblStr() As Str
        Return SetDBDblStr(Me)
    End Function
#End Region

#Region "Public Shared関数:データベース用の文字列に変換する"
    ''' <summary>
    ''' Blank input (empty or only spaces) gives a quoted single space ' ' instead of ''; any other
    ''' input takes the setDBStr result.
    ''' </summary>
    Public Shared Function SetDBStrS(ByVal sSrc As Str) As Str
        Dim w_sOrg As String = setDBStr(sSrc, "")
        If sSrc.IsSP Then
            Return "' '"
        Else
            Return w_sOrg
        End If
    End Function
    Public Function SetDBStrS() As Str
        Return SetDBStrS(Me)
    End Function
#End Region

#Region "Public Shared関数:文字列型から＜クラス型へ変換する。"
    ''' <summary>
    ''' Nothing gives an empty string; otherwise the raw builder text comes back untrimmed, which is
    ''' how many internal calls keep spaces that Val would drop.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal wi_oStr As Str) As String
        If IsNothing(wi_oStr) Then
            Return ""
        End If
        Return wi_oStr.p_sVal.ToString
    End Operator
#End Region

#Region "Public Shared関数:＞クラス型から文字列型へ変換する。"
    ''' <summary>
    ''' Copies the String into a fresh builder untrimmed, and lets a String be passed wherever a Str
    ''' parameter is declared.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal wi_sStr As String) As Str
        Dim w_oStr As New Str
        w_oStr.p_sVal.Append(wi_sStr)
        Return w_oStr
    End Operator
#End Region

#Region "Public Shared関数：最後に文字列を付け足す"
    ''' <summary>
    ''' The Str side contributes its trimmed Val and the String side is used as is, so Str " a "
    ''' &amp; "b" gives "ab".
    ''' </summary>
    Public Overloads Shared Operator &(ByVal sfrom As Str, ByVal sTo As String) As String
        Return sfrom.Val & sTo
    End Operator
    Public Overloads Shared Operator &(ByVal sFrom As String, ByVal sTo As Str) As String
        Return sFrom & sTo.Val
    End Operator
    Public Overloads Shared Operator &(ByVal sFrom As Str, ByVal sTo As Str) As String
        Return sFrom.Val & sTo.Val
    End Operator
#End Region

#Region "Public Shared関数：キャスト"
    ''' <summary>
    ''' Parses through S2Dbl, and VB's Double-to-Integer conversion then rounds half to even, so
    ''' "2.5" gives 2 and "3.5" gives 4.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(ByVal sFrom As Str) As Integer
        Return sFrom.S2Dbl()
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal sFrom As Str) As Double
        Return sFrom.S2Dbl()
    End Operator
#End Region

#Region "Public関数：文字列置換"
    Public Overloads Shared Function Replace(ByVal oDst As Str, ByVal oIN As Str, ByVal oOut As Str) As Str
        Return oDst.Val.Replace(oIN, oOut)
    End Function
    ''' <summary>
    ''' Returns a new Str and leaves Me unchanged, unlike the instance methods here that write back
    ''' into Val; the UCase and LCase instance forms behave the same.
    ''' </summary>
    Public Overloads Function Replace(ByVal oIN As Str, ByVal oOut As Str) As Str
        Return New Str(Replace(Me, oIN, oOut))
    End Function
#End Region

#Region "Public Shared関数:後方の検索"
    ''' <summary>
    ''' Start -1 searches from the end; the result is a 1-based character position or 0.
    ''' </summary>
    Public Overloads Shared Function InStrRev(ByVal sSrc As Str, ByVal sSearch As Str, Optional ByVal Start As Integer = -1) As Integer
        Return Strings.InStrRev(sSrc, sSearch, Start)
    End Function
    Public Overloads Function InStrRev(ByVal sSearch As String, Optional ByVal Start As Integer = -1) As Integer
        Return InStrRev(Val, sSearch, Start)
    End Function
#End Region

#Region "Public Shared関数:大文字へ変換"
    Public Overloads Shared Function UCase(ByVal sSrc As Str) As Str
        Return Strings.UCase(sSrc.Val)
    End Function
    Public Overloads Function UCase() As Str
        Return UCase(Val)
    End Function
#End Region

#Region "Public Shared関数:小文字へ変換"
    Public Overloads Shared Function LCase(ByVal sSrc As Str) As Str
        Return Strings.LCase(sSrc.Val)
    End Function
    Public Overloads Function LCase() As Str
        Return LCase(Val)
    End Function
#End Region

#Region "Public関数:正規表現で検索"
    ''' <summary>
    ''' iSt is a 0-based character index for Regex.Match, unlike the 1-based positions elsewhere in
    ''' this class. The Regex is built anew on each call.
    ''' </summary>
    Public Overloads Shared Function Regexp(ByVal sSrc As Str, ByVal sSearchstr As String _
                                            , Optional ByVal iSt As Integer = -1) As Boolean
        Dim ResultMatch As Match
        Dim ResultRegex As Regex = New Regex(sSearchstr)

        If iSt = -1 Then
            ResultMatch = ResultRegex.Match(sSrc.Val)
        Else
            ResultMatch = ResultRegex.Match(sSrc.Val, iSt)
        End If

        Return ResultMatch.Success
    End Function
    Public Overloads Function Regexp(ByVal sSearchStr As String) As Boolean
        Return Regexp(Me, sSearchStr)
    End Function
#End Region

#Region "Public関数:正規表現で検索し、該当文字列を返す"
    ''' <summary>
    ''' Returns the text of the first match, or an empty string when nothing matches.
    ''' </summary>
    Public Overloads Shared Function GetRegExp(ByVal sSrc As String, ByVal sSearch As String) As String
        Dim ResultMatch As Match
        Dim ResultRegex As Regex = New Regex(sSearch)

        ResultMatch = ResultRegex.Match(sSrc)

        If ResultMatch.Success = True Then
            Return ResultMatch.Groups(0).Value
        End If
        Return ""
    End Function
#End Region

#Region "Public Shared関数:文字列の中の改行を削除する"
    ''' <summary>
    ''' Removes every CR LF pair, while a lone CR or LF stays. The search resumes at the removal
    ''' point: for "a" &amp; vbCrLf &amp; "b", i is 2, Left keeps "a" and Right keeps 4 - 2 - 1 = 1
    ''' character, "b".
    ''' </summary>
    Public Overloads Shared Function DelCRLF(ByVal s As String) As String
        Dim i As Integer
        Dim s1 As String = s
        i = 1
        Do
            i = InStr(i, s1, vbCrLf)
            If i > 0 Then
                s1 = Left(s1, i - 1) & Right(s1, Len(s1) - i - 1)
            End If
        Loop Until i = 0

        Return s1
    End Function
    Public Overloads Function DelCRLF() As Str
        Val = DelCRLF(Val)
        Return Me
    End Function

#End Region

#Region "Public Shared関数:指定された文字で指定数の文字列を生成する"
    ''' <summary>
    ''' Only the first character of wsStr is repeated, so StringsMake("ab", 3) gives "aaa".
    ''' </summary>
    Public Overloads Shared Function StringsMake(ByVal wsStr As String, ByVal wiCount As Integer) As Str
        Dim w_achrStr() As Char = wsStr.ToCharArray()
        Dim w_shStr As New String(w_achrStr(0), wiCount)
        Return w_shStr
    End Function
#End Region

#Region "Public Shared関数:文字列の中の最初と最後の改行を削除する"
    ''' <summary>
    ''' Removes at most one CR LF from the start and one from the end, so vbCrLf &amp; "ab" &amp;
    ''' vbCrLf gives "ab". The end check needs the last CR LF to begin at Len - 1.
    ''' </summary>
    Public Overloads Shared Function TrimCRLF(ByVal s As String) As String
        If InStr(s, vbCrLf) = 1 Then
            s = Mid(s, 3)
        End If
        If Len(s) >= 2 AndAlso InStrRev(s, vbCrLf) = Len(s) - 1 Then
            s = Left(s, Len(s) - 2)
        End If
        Return s
    End Function
#End Region

#Region "Public関数：整数型として返す"
    ''' <summary>
    ''' Integer.MinValue marks text that isn't a whole number, such as "12.5", "1,000" or blank
    ''' text.
    ''' </summary>
    Public Function GetInt() As Integer
        Dim result As Integer
        If Not Integer.TryParse(Val, result) Then
            Return Integer.MinValue
        End If
        Return result
    End Function
#End Region

#Region "Public Shared関数:演算子('==')のオーバーロード"
    '変数同士
    Public Overloads Shared Operator =(ByVal sSrc As Str, ByVal sDst As Str) As Boolean
        ' Comparisons use the trimmed Val of each Str but take a String operand as is. So Str "a "
        ' equals the String "a", while Str "a" does not equal the String "a ".
        If sSrc.Val = sDst.Val Then
            Return True
        End If
        Return False
    End Operator
    Public Overloads Shared Operator <>(ByVal sSrc As Str, ByVal sDst As Str) As Boolean
        If sSrc.Val = sDst.Val Then
            Return False
        End If
        Return True
    End Operator

    '変数と文字列
    Public Overloads Shared Operator =(ByVal sSrc As Str, ByVal sDst As String) As Boolean
        If sSrc.Val = sDst Then
            Return True
        End If
        Return False
    End Operator
    Public Overloads Shared Operator <>(ByVal sSrc As Str, ByVal sDst As String) As Boolean
        If sSrc.Val = sDst Then
            Return False
        End If
        Return True
    End Operator

    '文字列と変数
    Public Overloads Shared Operator =(ByVal sSrc As String, ByVal sDst As Str) As Boolean
        If sSrc = sDst.Val Then
            Return True
        End If
        Return False
    End Operator
    Public Overloads Shared Operator <>(ByVal sSrc As String, ByVal sDst As Str) As Boolean
        If sSrc = sDst.Val Then
            Return False
        End If
        Return True
    End Operator
#End Region

#Region "Public関数：指定された区切り文字で分割する"
    ''' <summary>
    ''' Only the first character of wsDelimiter splits the trimmed Val: with ",;" the text "a,b;c"
    ''' gives "a" and "b;c".
    ''' </summary>
    Public Function Split(ByVal wsDelimiter As String) As String()

        Return Strings.Split(Val, Left(wsDelimiter, 1))
    End Function
#End Region
End Class
