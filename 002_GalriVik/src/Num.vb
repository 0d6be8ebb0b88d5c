' Holds one Double and rounds, truncates or raises it to a given number of decimal digits, or
' turns it into SQL literal or display text. Each operation has a Shared form that works on a
' passed value and an instance form that works on Val. The three rounding instance forms also
' write their result back into Val. Widening conversions to and from Double let a Num stand where
' a Double is expected.
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
'!個別クラスNUM
Public Class Num


    Private p_dNum As Double

#Region "コンストラクタ"

    Public Sub New()
        MyBase.New()
        p_dNum = 0
    End Sub

    Public Sub New(ByVal wi_dvalue As Double)
        MyBase.New()
        Me.Val = wi_dvalue
    End Sub

    Public Sub New(ByVal value As Int32)
        MyBase.New()
        Me.Val = value
    End Sub

    Public Sub New(ByVal value As Int64)
        MyBase.New()
        Me.Val = value
    End Sub

    Public Sub New(ByVal value As Num)
        MyBase.New()
        Me.Val = value.Val
    End Sub

#End Region

#Region "プロパティ:値"
    Public Property Val() As Double
        Get
            Return Me.p_dNum
        End Get
        Set(ByVal Value As Double)
            Me.p_dNum = Value
        End Set
    End Property
#End Region

#Region "Public Shared関数：四捨五入処理"
    ''' <summary>
    ''' Rounds half away from zero: it scales the value, shifts it 0.5 away from zero and cuts it to
    ''' a whole number. Round(2.345, 2) is Int(235.0) / 100 = 2.35, and Round(-2.345, 2) is
    ''' Fix(-235.0) / 100 = -2.35.
    ''' </summary>
    Public Overloads Shared Function Round(ByVal w_dVal As Double, ByVal w_iDFig As Integer) As Double
        Dim w_dwk As Double
        w_dwk = Math.Pow(10, w_iDFig)
        If w_dVal > 0 Then
            Return Int((w_dVal * w_dwk) + 0.5) / w_dwk
        Else
            Return Fix((w_dVal * w_dwk) - 0.5) / w_dwk
        End If
    End Function

    Public Overloads Function Round(ByVal w_iDFig As Integer) As Double
        Val = Round(Val, w_iDFig)
        Return Val
    End Function
#End Region

#Region "Public Shared関数：ROUNDDOWN関数 数値を切り捨て"
    ''' <summary>
    ''' Truncates toward zero by way of text. For 3.789 at 1 digit, w_dDflg is 0.1 and Fix(37.89)
    ''' gives "37". S2Dbl turns that back into 37, so the result is 37 * 0.1 = 3.7.
    ''' </summary>
    Public Overloads Shared Function RoundDown(ByVal wi_dVal As Double, Optional ByVal wi_iDflg As Integer = 0) As Double
        Dim w_dDflg As Double
        Dim w_iIdx As Integer
        Dim w_oStr As New Str

        w_dDflg = Math.Pow(10, wi_iDflg * -1)
        ' Multiplies by 10 to the wi_iDflg power, then keeps the whole part, unrounded.
        w_oStr.Val = CStr(Fix(wi_dVal / w_dDflg))
        w_iIdx = InStr(w_oStr.Val, ".")
        If w_iIdx > 0 Then
            w_oStr.Val = w_oStr.Left(w_iIdx - 1)
        End If

        Return w_oStr.S2Dbl * w_dDflg

    End Function
    Public Overloads Function RoundDown(Optional ByVal wi_iDflg As Integer = 0) As Double
        Val = RoundDown(Val, wi_iDflg)
        Return Val
    End Function
#End Region

#Region "Public Shared関数:RoundUp、数値を切り上げる"
    ''' <summary>
    ''' Rounds away from zero, not upward. RoundUp(2.31, 1) is Ceiling(23.1) / 10 = 2.4, while
    ''' RoundUp(-2.31, 1) is Floor(-23.1) / 10 = -2.4.
    ''' </summary>
    Public Overloads Shared Function RoundUp(ByVal dValue As Double, Optional ByVal iDigits As Integer = 0) As Double
        Dim dRate As Double = System.Math.Pow(10, iDigits)
        If dValue > 0.0F Then
            Return System.Math.Ceiling(dValue * dRate) / dRate
        Else
            Return System.Math.Floor(dValue * dRate) / dRate
        End If
    End Function
    Public Overloads Function RoundUp(Optional ByVal iDigits As Integer = 0) As Double
        Val = RoundUp(Val, iDigits)
        Return Val
    End Function
#End Region

#Region "Public Shared関数：数値をデータベース用の文字列に変換する"
    Public Overloads Shared Function setDBNum(ByVal dSrc As Double) As String
        If dSrc = 0 Then
            Return "0"
        End If
        Return dSrc.ToString()
    End Function
    Public Overloads Function setDBNum() As String
        Return setDBNum(Val)
    End Function
#End Region

#Region "Public Shared関数:数値をデータベース用の文字列に変換する(NULL入り)"
    ''' <summary>
    ''' Zero becomes the unquoted SQL keyword NULL, so a real zero can't be written through this
    ''' form.
    ''' </summary>
    Public Overloads Shared Function setDBNumNull(ByVal dSrc As Double) As String
        If dSrc = 0 Then
            Return "NULL"
        End If
        Return dSrc.ToString()
    End Function
    Public Overloads Function setDBNumNull() As String
        Return setDBNumNull(Val)
    End Function
#End Region

#Region "Public Shared関数:その他"
    ''' <summary>
    ''' VB's conversion of a Double to Long rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(ByVal oNum As Num) As Long
        Return oNum.Val
    End Operator

    Public Overloads Shared Widening Operator CType(ByVal dNum As Double) As Num
        Return New Num(dNum)
    End Operator

    Public Overloads Shared Widening Operator CType(ByVal dFrom As Num) As Double
        Return dFrom.Val
    End Operator
#End Region

#Region "Public Shared関数:フォーマット()"

    ''' <summary>
    ''' A blank format falls back to "#,###", which groups thousands and drops decimals. So 1234.56
    ''' gives "1,235", and 0 gives an empty string.
    ''' </summary>
    Public Overloads Shared Function Fmt(ByVal wi_sSrc As Num, Optional ByVal wi_sFmt As String = "") As String
        Dim w_dSrc As Double
        Dim w_oFmt As Str
        w_dSrc = New Num(wi_sSrc)
        w_oFmt = New Str(wi_sFmt)
        If w_oFmt.IsSP Then
            w_oFmt = "#,###"
        End If

        Return w_dSrc.ToString(w_oFmt)
    End Function
    Public Overloads Function Fmt(Optional ByVal wi_sFmt As String = "") As String
        Return Fmt(Val, wi_sFmt)
    End Function
#End Region

End Class
