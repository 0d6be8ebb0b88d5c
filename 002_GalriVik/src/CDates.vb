''' <summary>
''' oStr=New CDates("20070101")
''' oStr="20070101"
''' </summary>
''' <remarks>
''' </remarks>
Public Class CDates
    '和暦補正
    Private Shared p_iWarekiConv As Integer
    ''' <summary>
    ''' 内部的に保持するデータ
    ''' </summary>
    ''' <remarks></remarks>
    Private p_sDate As String

    ''' <summary>
    ''' 初期化
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Goes through the Val property, so an instance made this way has the empty value and
        ' passes IsSP.
        Me.Val = ""
    End Sub

    ''' <summary>
    ''' 初期設定
    ''' </summary>
    ''' <param name="sSrc">設定の対象となる日付(yyyyMMdd or yyyy/MM/dd or yyyyMM or yyyy/MM などm/d表示もOK)</param>
    ''' <remarks>ValにsSrcがそのままセットされる</remarks>
    Public Sub New(ByVal sSrc As String)

        ' Blank input skips the date check and leaves the value empty, so New CDates("") never
        ' throws.
        If Str.IsSP(sSrc) = True Then
            Me.Val = ""
            Return

        End If
        Dim dtmP As Date
        ' Fmt first rearranges digit forms, for example "20070105" into "2007/01/05". An
        ' impossible date such as "20070230" already throws inside Fmt, because New Date(2007, 2,
        ' 30) fails. Text that is not all digits reaches TryParse unchanged.
        If DateTime.TryParse(Fmt(sSrc, ""), dtmP) = False Then
            ' The message carries the rearranged text and the length of the input with its symbols
            ' removed.
            Throw New Exception("日付に変換できません。" & Fmt(sSrc, "") & "," & Str.Len(Str.RmSym(sSrc)))
        End If

        ' The text is stored as the caller wrote it, not the rearranged form, so "2007/1/5" stays
        ' "2007/1/5".
        Me.Val = sSrc

    End Sub

    ''' <summary>
    ''' 日付を取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>文字列から::を抜いた形で設定する("100101 or 101010.12345 or 101010")</remarks>
    Public Property Val() As String
        Get
            Return p_sDate
        End Get
        Set(ByVal Value As String)
            ' Setting Val skips the constructor's check. The era conversions below rely on this to
            ' store era text, which would not parse as a Western date.
            p_sDate = Value
        End Set
    End Property
    ''' <summary>
    ''' 日付をDate型で取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' 日付が設定値なら下桁によって　yyyy/MM/dd hh:mm:ss ff/yyyy/MM/dd hh:mm:ss/yyyy/MM/dd/hh:mm:ss ff/hh:mm:ss のどれかで返る
    ''' </remarks>
    Public Property ValDate() As Date
        Get
            Dim dt_Buff As New Date
            ' Text that does not parse, including "", gives DateTime.MinValue instead of an
            ' exception; callers test for that value. Eight digits are read as yyyyMMdd.
            If DateTime.TryParse(p_sDate, dt_Buff) = True _
            OrElse DateTime.TryParseExact(p_sDate, "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, dt_Buff) Then '取得できたら
                Return dt_Buff
            Else
                Return DateTime.MinValue
            End If

        End Get
        Set(ByVal Value As Date)
            '★文字列の形によって入り方が異なる必要あり
            Dim bYmd As Boolean
            If Value.Year > 0 Or Value.Month > 0 Or Value.Day > 0 Then
                bYmd = True
            Else
                bYmd = False
            End If
            Dim bHms As Boolean
            ' The time part counts as present when hour, minute or second is nonzero. Milliseconds
            ' alone do not count, so 2007/01/05 00:00:00.500 is stored as "2007/01/05".
            If Value.Hour > 0 Or Value.Minute > 0 Or Value.Second > 0 Then
                bHms = True
            Else
                bHms = False
            End If
            Dim bMS As Boolean
            If Value.Millisecond > 0 Then
                bMS = True
            Else
                bMS = False
            End If
            ' "ff" writes hundredths after a space. For example, 2007/01/05 13:04:09.250 becomes
            ' "2007/01/05 13:04:09 25".
            If bYmd = True And bHms = True And bMS = True Then
                p_sDate = Value.ToString("yyyy/MM/dd HH:mm:ss ff")
            ElseIf bYmd = True And bHms = True Then
                ' For example, 2007/01/05 13:04:09 with no milliseconds is stored as "2007/01/05
                ' 13:04:09".
                p_sDate = Value.ToString("yyyy/MM/dd HH:mm:ss")
            ElseIf bYmd = True Then
                p_sDate = Value.ToString("yyyy/MM/dd")
            ElseIf bHms = True And bMS = True Then
                p_sDate = Value.ToString("HH:mm:ss ff")
            ElseIf bHms = True Then
                p_sDate = Value.ToString("HH:mm:ss")
            End If

        End Set
    End Property

    ''' <summary>
    ''' 日付をStrObjとして取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>文字列から::を抜いた形で設定する("100101 or 101010.12345 or 101010")</remarks>
    Public Property sStr() As Str
        Get
            ' Each read builds a new Str from the stored text. Changes a caller makes to that Str
            ' reach p_sDate only when the Str is assigned back through this property.
            Return New Str(p_sDate)
        End Get
        Set(ByVal Value As Str)
            p_sDate = Value.Val()
        End Set
    End Property

    ''<title>hh:mm文字列の時刻をチェック</title>
    ''<argm name="time">処理時刻　4ケタ</argm>
    ''<refm></refm>
    ''<vers></vers>
    ''<retn></retn>
    ''<bigin>2005/06/09 CmnDate.ChkHm</bigin>
    ''<revs></revs>
    Public Shared Function ChkHm(ByVal timebuff As Str) As Boolean
        Dim sTime As New Str
        timebuff.Trim()
        ' Only "hh:mm" (5 characters) or "hhmm" (4) are checked. Any other length leaves the
        ' function without a return value, which gives False.
        If timebuff.Len <> 5 And timebuff.Len <> 4 Then
            Exit Function                               '' hh:mm
        End If
        Dim rc As Boolean

        Dim hh, mm As Str

        If timebuff.Len = 5 Then
            hh = timebuff.Left(2)
            mm = timebuff.Mid(4, 2)
        Else
            hh = timebuff.Left(2)
            mm = timebuff.Mid(3, 2)
        End If
        ' Both layouts are rebuilt as "hh:mm:01" and handed to ChkHms, so only the hour and minute
        ' are really tested. For example, "0930" becomes "09:30:01", which is valid.
        sTime.Add(hh)
        sTime.Add(":" & mm)
        sTime.Add(":01")
        rc = ChkHms(sTime)
        If rc = False Then
            Return False
        End If
        Return True

    End Function
    ''' <summary>
    ''' 文字列の時刻をチェック
    ''' </summary>
    ''' <returns>True:時刻として有効</returns>
    ''' <remarks>hh:mmの形のみ</remarks>
    Public Function ChkHm() As Boolean
        Return ChkHm(Me.sStr)
    End Function

    ''<title>hh:mm:ss文字列の時刻をチェック</title>
    ''<argm name="time">処理時刻　6ケタ</argm>
    ''<refm></refm>
    ''<vers></vers>
    ''<retn></retn>
    ''<bigin>2005/06/09 CmnDate.ChkHms</bigin>
    ''<revs></revs>
    Public Shared Function ChkHms(ByVal timebuff As Str) As Boolean
        timebuff.Trim()
        ' Accepts "hh:mm:ss" (8 characters) or "hhmmss" (6). Any other length falls out with the
        ' default False.
        If timebuff.Len <> 8 And timebuff.Len <> 6 Then
            Exit Function                               '' hh:mm
        End If
        Dim hh, mm, ss As Str
        If timebuff.Len = 8 Then
            hh = timebuff.LeftB(2)
            mm = timebuff.MidB(4, 2)
            ss = timebuff.MidB(7, 2)
        Else
            hh = timebuff.Left(2)
            mm = timebuff.Mid(3, 2)
            ss = timebuff.Mid(5, 2)
        End If
        ' The hour must be 0 to 23, and the minute and second 0 to 59. For example, "235960" fails
        ' on its seconds.
        If (0 <= hh.S2Dbl() And hh.S2Dbl() < 24) = False Then Return False
        If (0 <= mm.S2Dbl() And mm.S2Dbl() <= 59) = False Then Return False
        If (0 <= ss.S2Dbl() And ss.S2Dbl() <= 59) = False Then Return False
        Return True

    End Function
    ''' <summary>
    ''' 文字列の時刻をチェック
    ''' </summary>
    ''' <returns>True:時刻として有効</returns>
    ''' <remarks>hh:mmの形のみ</remarks>
    Public Function ChkHms() As Boolean
        Return ChkHms(Me.sStr)
    End Function
    ''' <summary>
    ''' 日付変換用和暦をセット
    ''' </summary>
    ''' <param name="wDiff">和暦との差</param>
    ''' <remarks></remarks>
    Public Shared Sub setWarekiDiff(ByVal wDiff As Integer)
        ' The difference is shared by every instance and is 0 until it is set. Era-to-Western
        ' conversions add it and Western-to-era conversions subtract it. For example, with 1988,
        ' era year 19 becomes 2007.
        p_iWarekiConv = wDiff
    End Sub

    ''' <summary>
    ''' 和暦変換で用いている変換差を取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetWarekiDiff() As Integer
        Return p_iWarekiConv
    End Function

    ''<titile>和暦日付チェック</titile>
    ''<argm name="wDate">平成yymmdd漢字のついていない数字6ケタ</argm>
    ''<refm></refm>
    ''<vers></vers>
    ''<retn>エラーでないときButtonOK</retn>
    ''<bigin></bigin>
    ''<revs></revs>
    Public Shared Function ChkLEDate(ByVal wDate As Str) As Boolean
        Dim sLdate As New Str        ' 平成日付
        ' Accepts "yymmdd" (6 characters) or "yy/mm/dd" (8). The year is the era year plus the
        ' shared difference.
        If wDate.Len <> 6 And wDate.Len <> 8 Then    ' 長さは正しいか？
            Return False
        End If
        Dim ddate As Integer           ' 設定用
        Dim ymd As Integer
        Dim mmdate As Integer
        Dim dtmP As Date
        Try
            Select Case wDate.Len
                Case 8
                    ymd = wDate.Left(2).S2Int + p_iWarekiConv
                    mmdate = wDate.Mid(4, 2).S2Int
                    ddate = wDate.Mid(7, 2).S2Int
                    ' Format with an empty pattern writes plain numbers, so this builds text such
                    ' as "2007/2/30" for DateValue.
                    sLdate = Format(ymd, "") & "/" & Format(mmdate, "") & "/" & Format(ddate, "")
                Case Else 'case 6
                    ymd = wDate.Left(2).S2Int + p_iWarekiConv
                    mmdate = wDate.Mid(3, 2).S2Int
                    ddate = wDate.Mid(5, 2).S2Int
                    sLdate = Format(ymd, "") & "/" & Format(mmdate, "") & "/" & Format(ddate, "")
            End Select
            ' DateValue throws for a date that does not exist. The Catch turns that, or any other
            ' failure in the block, into False.
            dtmP = DateValue(sLdate)                          ' 存在しない日付を起こす
        Catch ex As Exception                     ' 正しくない
            Return False
        End Try
        ChkLEDate = True
    End Function
    ''' <summary>
    ''' 和暦日付かどうか
    ''' </summary>
    ''' <returns>True:和暦日付形式</returns>
    ''' <remarks>ym6 or yymmdd8の形で検証</remarks>
    Public Function ChkLEDate() As Boolean
        Return ChkLEDate(Me.sStr)
    End Function

    ''' <summary>
    ''' 和暦年月6ケタ　－－＞西暦年月6ケタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Function EmToYm() As CDates
        ' Replaces this instance's value with the converted one and returns Me, so calls can be
        ' chained. A failed conversion leaves the value empty.
        Me.sStr = EmToYm(Me).sStr
        Return Me
    End Function
    ''' <summary>
    ''' 和暦年月6ケタ　－－＞西暦年月6ケタ
    ''' </summary>
    ''' <param name="wdatebuff">平成yymmdd漢字のついていない数字6ケタ</param>
    ''' <returns>西暦年月日 yyyymmdd</returns>
    ''' <remarks>EraMonth to YearMonth
    ''' </remarks>
    Public Shared Function EmToYm(ByVal wdatebuff As CDates) As CDates
        Dim d As Str = wdatebuff.sStr
        Dim mm As Str
        Dim yy As Str
        Dim bxFlag As Boolean

        Try
            d = Trim(d)

            ' Reads "yymm" (4 characters) or "yy/mm" (5). Any other length gives an empty CDates.
            If d.Len <> 4 And d.Len <> 5 Then                            ' 長さは正しいか？
                Return New CDates
            End If

            '/ありの対応-----s-----2010.04.06------------------------------
            If d.Len = 5 Then
                yy = d.Left(2)
                mm = d.Mid(4, 2)
                bxFlag = True
            Else
                yy = d.Left(2)
                mm = d.Mid(3, 2)
                bxFlag = False
            End If
            ' The era year plus the difference is padded to four digits. For example, "19" with
            ' 1988 gives "2007".
            yy = Format(yy.S2Int + p_iWarekiConv, "0000")
            If bxFlag = True Then '/で区切る場合
                ' The result passes through the checking constructor. A bad month such as "19/13"
                ' makes Fmt throw, and the Catch returns an empty CDates.
                EmToYm = New CDates(Trim(yy) & "/" & mm)
            Else
                EmToYm = New CDates(Trim(yy) & mm)
            End If
            '/ありの対応-----e-----2010.04.06------------------------------

        Catch ex As Exception                                  ' 正しくない
            Return New CDates
        End Try
    End Function
    ''' <summary>
    ''' 和暦年月日（漢字なし）ー－＞西暦年月日
    ''' </summary>
    ''' <remarks></remarks>
    Public Function EmdToYmd() As CDates
        Me.sStr = EmdToYmd(Me).sStr
        Return Me
    End Function

    ''' <summary>
    ''' 和暦年月日（漢字なし）ー－＞西暦年月日
    ''' </summary>
    ''' <param name="wdatebuff">平成yymmdd漢字のついていない数字6ケタ</param>
    ''' <returns>西暦年月日 yyyymmdd</returns>
    ''' <remarks>EraMonthDay to YearMonthDay
    ''' </remarks>
    Public Shared Function EmdToYmd(ByVal wdatebuff As CDates) As CDates

        Dim d As Str = wdatebuff.sStr
        Dim mm As Str
        Dim dd As Str
        Dim yy As Str
        Dim bxFlag As Boolean

        Try
            d.Trim()

            ' Reads "yymmdd" (6 characters) or "yy/mm/dd" (8), and keeps the slash layout in the
            ' result.
            If d.Len <> 6 And d.Len <> 8 Then                            ' 長さは正しいか？
                Return New CDates
            End If

            If d.Len = 8 Then
                yy = d.Left(2)
                mm = d.Mid(4, 2)
                dd = d.Mid(7, 2)
                bxFlag = True
            Else
                yy = d.Left(2)
                mm = d.Mid(3, 2)
                dd = d.Mid(5, 2)
                bxFlag = False
            End If
            yy = Format(yy.S2Int + p_iWarekiConv, "0000")
            If bxFlag = True Then '文字列の日付にする
                ' The constructor checks the Western date. For example, "19/02/30" becomes
                ' "2007/02/30", Fmt throws, and an empty CDates is returned.
                EmdToYmd = New CDates(Trim(yy) & "/" & mm & "/" & dd)
            Else
                EmdToYmd = New CDates(Trim(yy) & mm & dd)
            End If

        Catch ex As Exception                                  ' 正しくない
            Return New CDates
        End Try
    End Function
    ''' <summary>
    ''' 西暦 ー－＞和暦
    ''' </summary>
    ''' <remarks></remarks>
    Public Function YmdToEmd() As CDates
        Me.sStr = YmdToEmd(Me).sStr
        Return Me
    End Function

    ''' <summary>
    ''' 西暦日付ー－＞和暦
    ''' </summary>
    ''' <param name="wdatebuff">yyyy(/)mm(/)dd</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function YmdToEmd(ByVal wdatebuff As CDates) As CDates
        Dim d As Str = wdatebuff.sStr
        Dim mm As Str
        Dim dd As Str
        Dim yy As Str
        Dim bxFlag As Boolean                                   ' スラッシュあり、なしフラグ
        d.Trim()
        ' Reads "yyyymmdd" (8 characters) or "yyyy/mm/dd" (10). Unlike the era-to-Western
        ' conversions, this one has no Try block.
        If d.Len <> 8 And d.Len <> 10 Then                     ' 長さは正しいか？
            Return New CDates
        End If

        If d.Len = 10 Then
            yy = d.Left(4)
            mm = d.Mid(6, 2)
            dd = d.Mid(9, 2)
            bxFlag = True
        Else
            yy = d.Left(4)
            mm = d.Mid(5, 2)
            dd = d.Mid(7, 2)
            bxFlag = False
        End If
        ' The difference is subtracted and the result padded to at least two digits. For example,
        ' 2007 with 1988 gives "19".
        yy = Format(yy.S2Int - p_iWarekiConv, "00")
        ' The era text is set through Val: the constructor would check it as a Western date.
        If bxFlag = True Then
            YmdToEmd = New CDates With {.Val = Trim(yy) & "/" & mm & "/" & dd}
        Else
            YmdToEmd = New CDates With {.Val = Trim(yy) & mm & dd}
        End If
    End Function
    ''' <summary>
    ''' 西暦＊＊＊を和暦＊＊＊に変換
    ''' </summary>
    ''' <remarks></remarks>
    Public Function YmToEm() As CDates
        Me.sStr = YmToEm(Me).sStr
        Return Me
    End Function

    ''' <summary>
    ''' 西暦年月ー－＞和暦年月
    ''' </summary>
    ''' <param name="wdatebuff">西暦年月</param>
    ''' <returns>和暦年月</returns>
    ''' <remarks></remarks>
    Public Shared Function YmToEm(ByVal wdatebuff As CDates) As CDates
        Dim d As Str = wdatebuff.sStr
        Dim mm As Str
        Dim yy As Str
        Dim bxFlag As Boolean
        Try
            d.Trim()
            ' Reads "yyyymm" (6 characters) or "yyyy/mm" (7). The era result is stored through Val
            ' without a date check.
            If d.Len <> 6 And d.Len <> 7 Then                 ' 長さは正しいか？
                Return New CDates
            End If
            If d.Len = 7 Then
                yy = Left(d, 4)
                mm = Mid(d, 6, 2)
                bxFlag = True
            Else
                yy = Left(d, 4)
                mm = Mid(d, 5, 2)
                bxFlag = False
            End If
            yy = Format(yy.S2Int - p_iWarekiConv, "00")
            If bxFlag = True Then '文字列の日付にする
                YmToEm = New CDates With {.Val = Trim(yy) & "/" & mm}
            Else
                YmToEm = New CDates With {.Val = Trim(yy) & mm}
            End If
        Catch ex As Exception                                  ' 正しくない
            Return New CDates
        End Try

    End Function
    ''' <summary>
    ''' 日付かどうか
    ''' </summary>
    ''' <returns>True:日付</returns>
    ''' <remarks></remarks>
    Public Function ChkLDate() As Boolean
        Return ChkLDate(Me.sStr)
    End Function

    ''<title>和暦日付のチェック（西暦日付も）</title>
    ''<argm name="wDate">平成yymmdd漢字のついていない数字6ケタ 7ケタ yyyymmdd yyyymm</argm>
    ''<refm></refm>
    ''<vers></vers>
    ''<retn>エラーでないときButtonOK</retn>
    ''<bigin></bigin>
    ''<revs></revs>
    Public Shared Function ChkLDate(ByVal wDate As Str) As Boolean
        Dim sLdate As New Str        ' 日付
        ' Any length other than 6, 7, 8 or 10 is treated as valid, so partly typed text is not
        ' rejected here.
        If wDate.Len <> 6 And wDate.Len <> 7 And wDate.Len <> 8 And wDate.Len <> 10 Then Return True ' ユーザーを煩わしたくない日付をチェックするならば日付フィールドでのKeyPressで行う
        Dim ddate As Integer           ' 設定用
        Dim ymd As Integer
        Dim mmdate As Integer
        Dim dtmP As Date
        Try
            Select Case wDate.Len
                Case 10
                    ymd = wDate.Left(4).S2Int
                    mmdate = wDate.Mid(6, 2).S2Int
                    ddate = wDate.Mid(9, 2).S2Int
                    sLdate = Format(ymd, "") & "/" & Format(mmdate, "") & "/" & Format(ddate, "")
                Case 8
                    ymd = wDate.Left(4).S2Int
                    mmdate = wDate.Mid(5, 2).S2Int
                    ddate = wDate.Mid(7, 2).S2Int
                    sLdate = Format(ymd, "") & "/" & Format(mmdate, "") & "/" & Format(ddate, "")
                Case 7
                    ymd = wDate.Left(4).S2Int
                    mmdate = wDate.Mid(6, 2).S2Int
                    sLdate = Format(ymd, "") & "/" & Format(mmdate, "") & "/" & "01"
                ' Six characters are read here as Western yyyymm with day 1. For example, "200702"
                ' is tested as "2007/2/01".
                Case 6
                    ymd = wDate.Left(4).S2Int
                    mmdate = wDate.Mid(5, 2).S2Int
                    sLdate = Format(ymd, "") & "/" & Format(mmdate, "") & "/" & "01"
            End Select
            ' DateValue throws for a date that does not exist, such as "20070230", and the Catch
            ' returns False.
            dtmP = DateValue(sLdate)                          ' 存在しない日付を起こす
        Catch ex As Exception                     ' 正しくない
            Return False
        End Try
        Return True
    End Function
    ''<title>その月の最終日（月末）を求める</title>
    ''<argm name="wwStr">YYYYMM形式年月数字6けた</argm>
    ''<retn>YYYYMMDD　月末日</retn>
    ''<bigin></bigin>
    ''<revs></revs>
    Public Function LastOfMonth() As CDates
        Me.sStr = LastOfMonth(Me).sStr
        Return Me
    End Function

    ''' <summary>
    ''' その月の最終日（月末）を求める
    ''' </summary>
    ''' <param name="wwStr">string YYYYMM形式年月数字6けた</param>
    ''' <returns>YYYYMMDD　月末日</returns>
    ''' <remarks></remarks>
    Public Shared Function LastOfMonth(ByVal wwStr As CDates) As CDates
        Dim mDate As Integer           ' 月

        Dim yy As Integer
        Dim bxFlag As Boolean
        Dim f_buff As Str = wwStr.sStr
        f_buff = Trim(f_buff)
        ' Accepts yyyymm, yyyy/mm, yyyymmdd or yyyy/mm/dd. Any day part is ignored, and other
        ' lengths give an empty CDates.
        If f_buff.Len <> 6 And f_buff.Len <> 8 And f_buff.Len <> 10 And f_buff.Len <> 7 Then
            LastOfMonth = New CDates
            Exit Function
        End If

        Select Case f_buff.Len
            Case 6, 8
                yy = f_buff.Left(4).S2Int
                mDate = f_buff.Mid(5, 2).S2Int
                bxFlag = False
            Case 7, 10
                yy = f_buff.Left(4).S2Int
                mDate = f_buff.Mid(6, 2).S2Int
                bxFlag = True
        End Select

        If bxFlag = True Then
            ' Day 0 of the next month is the last day of this month. For example, "200702" gives
            ' DateSerial(2007, 3, 0), which is 2007/02/28, stored as "20070228". December rolls
            ' into day 0 of January, which is the 31st.
            LastOfMonth = New CDates(Format(DateSerial(yy, mDate + 1, 0), "yyyy/MM/dd"))
        Else
            LastOfMonth = New CDates(Format(DateSerial(yy, mDate + 1, 0), "yyyyMMdd"))
        End If

    End Function

    ''' <summary>
    ''' 年月日に指定数加算(減算)した値を取得する
    ''' </summary>
    ''' <param name="wi_sAddTani">加算する単位　"Y"=年 "M"=月 "D"=日</param>
    ''' <param name="wi_iAddNum">加算数(マイナスも可)</param>
    ''' <returns>年月日を返す</returns>
    ''' <remarks></remarks>
    Public Function Calc(ByVal wi_sAddTani As String, ByVal wi_iAddNum As Integer) As CDates
        ' Unlike the other instance methods, this one leaves Me unchanged. It returns a new CDates
        ' made from the result through the Str conversion.
        Return Calc(Me, wi_sAddTani, wi_iAddNum).sStr
    End Function

    ''' <summary>
    ''' 年月日に指定数加算(減算)した値を取得する
    ''' </summary>
    ''' <param name="wwi_sYMD">加算したい対象の日付（form=yyyyMMdd or yyyy/mm?/dd?）</param>
    ''' <param name="wi_sAddTani">加算する単位　"Y"=年 "M"=月 "D"=日</param>
    ''' <param name="wi_iAddNum">加算数(マイナスも可)</param>
    ''' <returns>年月日を返す</returns>
    ''' <remarks></remarks>
    Public Shared Function Calc(ByVal wwi_sYMD As CDates, ByVal wi_sAddTani As String, ByVal wi_iAddNum As Integer) As CDates
        Dim sY As Str
        Dim sM As Str
        Dim sD As Str
        Dim bFlg As Boolean
        Dim bdayFlg As Boolean '日指定がないときTrue
        Dim wi_sYMD As New Str(wwi_sYMD.sStr)
        bdayFlg = False
        If wi_sYMD.IsSP Then
            ' Converting "" runs the constructor's blank branch, so empty input gives an empty
            ' CDates.
            Return CType("", CDates) '年月日を返す
        End If
        ' A slash at position 5 selects the yyyy/MM/dd layout. Anything else is read as yyyyMMdd.
        If wi_sYMD.Mid(5, 1) = "/" Then
            bFlg = True
            sY = wi_sYMD.Left(4)
            sM = wi_sYMD.Mid(6, 2)
            sD = wi_sYMD.Mid(9, 2)
        Else '/なし
            bFlg = False
            sY = wi_sYMD.Left(4)
            sM = wi_sYMD.Mid(5, 2)
            sD = wi_sYMD.Mid(7, 2)
        End If
        ' With no day part, the arithmetic uses day 1 and the result also leaves the day out. For
        ' example, "200701" plus 1 month gives "200702".
        If Str.IsSP(sD) Then
            sD = "01" '空のときは１日をセット
            bdayFlg = True
        End If
        Dim wDate As Date
        wDate = DateSerial(sY, sM, sD)
        Select Case UCase(wi_sAddTani)
            Case "M"
                ' AddMonths lands on the month end when the day does not exist. For example,
                ' 2007/01/31 plus 1 month gives 2007/02/28.
                wDate = wDate.AddMonths(wi_iAddNum)
            Case "D"
                wDate = wDate.AddDays(wi_iAddNum)
            Case "Y"
                wDate = wDate.AddYears(wi_iAddNum)
            Case Else
                ' An unknown unit only shows a message. The date is returned without any addition.
                Dim strErr As String = "Date_Calcで単位の設定が違います。単位=[" & wi_sAddTani & "]"
                CMsg.Info(strErr)
        End Select
        If bFlg = True Then
            If bdayFlg = True Then
                Return New CDates((Trim(Format(wDate, "yyyy/MM"))))   '年月日を返す
            End If
            Return New CDates((Trim(Format(wDate, "yyyy/MM/dd"))))   '年月日を返す
        Else
            If bdayFlg = True Then
                Return New CDates((Trim(Format(wDate, "yyyyMM"))))   '年月日を返す
            End If
            Return New CDates((Trim(Format(wDate, "yyyyMMdd"))))   '年月日を返す
        End If
    End Function

    ''' <summary>
    ''' 長年月をフォーマットする
    ''' </summary>
    ''' <param name="wi_sFmt">変換したい文字列を設定する</param>
    ''' <returns>変換後文字列</returns>
    ''' <remarks></remarks>
    Public Function EFmt(Optional ByVal wi_sFmt As String = "") As CDates
        Me.sStr = EFmt(Me, wi_sFmt).sStr
        Return Me
    End Function
    ''' <summary>
    ''' 長年月をフォーマットする
    ''' </summary>
    ''' <param name="wi_sSrc">Format(":")/:(":")付きorなしどちらでもOK</param>
    ''' <param name="wi_sFmt">変換したい文字列を設定する</param>
    ''' <returns>変換後文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function EFmt(ByVal wi_sSrc As CDates, ByVal wi_sFmt As String) As CDates
        Dim w_Str2, sFmt As Str
        Dim w_Str As Str = wi_sSrc.sStr  '変換する文字列
        sFmt = wi_sFmt
        ' After the symbols are removed, only 6 digits (era date) or 4 digits (era month) are
        ' formatted. Any other length returns the given object itself.
        w_Str.RmSym()
        If w_Str.Len = 6 Then
            If sFmt.IsSP = True Then
                sFmt = "ee/MM/dd"
            End If
        ElseIf w_Str.Len = 4 Then
            If sFmt.IsSP = True Then
                sFmt = "ee/MM"
            End If
        Else
            Return wi_sSrc
        End If
        w_Str2 = ""
        ' A format other than the two known ones leaves w_Str2 empty, so the result is empty. For
        ' example, "190105" becomes "19/01/05".
        Select Case sFmt.Val
            Case "ee/MM/dd"
                w_Str2 = w_Str.Left(2) & "/" & w_Str.Mid(3, 2) & "/" & w_Str.Mid(5, 2)
            Case "ee/MM"
                w_Str2 = w_Str.Left(2) & "/" & w_Str.Mid(3, 2)
        End Select
        Return New CDates With {.Val = w_Str2}
    End Function
    ''' <summary>
    ''' 日付を書式に従って文字列に変換する
    ''' </summary>
    ''' <param name="wi_sFmt">d,dd M,MM,yy,yyyyを適当に組み合わせて指定する（mを前につける     m/dd など）</param>
    ''' <returns>書式に従って変換された文字列</returns>
    ''' <remarks>yyyymmdd（文字列）を　”yyyy/mm/dd”に変換するようなとき使用する　Me.Fmt("yyyy/mm/dd")
    ''' (1)正しい日付でない場合 &gt;&gt; Exceptionを投げる 
    ''' (2)日付でない文字列が設定    &gt;&gt; その文字列をそのまま返す
    ''' (3)         設定なし    &gt;&gt; ""を帰す  
    ''' </remarks>
    Public Function Fmt(Optional ByVal wi_sFmt As String = "") As String
        Return Fmt(Me.Val, wi_sFmt)
    End Function

    ''' <summary>
    ''' 日付を書式に従って文字列に変換する
    ''' </summary>
    ''' <param name="wi_sSrc">処理する日付yyyymmdd or mm/dd/yyyy</param>
    ''' <param name="wi_sFmt">d,dd M,MM,yy,yyyyを適当に組み合わせて指定する（m/dd/yyyy  mm/dd/yyyy  yyyy/MM/dd  mm/dd  など）</param>
    ''' <returns>書式に従って変換された文字列</returns>
    ''' <remarks>yyyymmdd（文字列）を　”yyyy/mm/dd”に変換する時使用する　Me.Fmt("yyyy/mm/dd")
    ''' (1)正しい日付でない場合 &gt;&gt; Exceptionを投げる 
    ''' (2)日付でない文字列が設定    &gt;&gt; その文字列をそのまま返す
    ''' (3)         設定なし    &gt;&gt; ""を帰す  
    ''' </remarks>
    Public Shared Function Fmt(ByVal wi_sSrc As String, ByVal wi_sFmt As String) As String
        Dim oStr As New Str(wi_sSrc)
        Dim sFmt As New Str(wi_sFmt)
        Dim iDt, iMt, iYr As Integer
        oStr.RmSym()
        ' Text that is empty once its symbols are removed gives "".
        If oStr.IsSP = True Then
            Return ""
        End If
        Dim w_int As Integer
        ' Only text that is all digits after removing symbols, and that fits in an Integer, is
        ' treated as a date. Other text, or a digit count other than 8, 6 or 4, is returned as
        ' given.
        If Integer.TryParse(Str.RmSym(wi_sSrc), w_int) Then
            If oStr.Len = 8 Then
                iYr = oStr.Left(4).S2Int
                iMt = oStr.Mid(5, 2).S2Int
                iDt = oStr.Mid(7, 2).S2Int
                If sFmt.IsSP = True Then
                    sFmt = "yyyy/MM/dd"
                End If
            ElseIf oStr.Len = 6 Then
                iYr = oStr.Left(4).S2Int
                iMt = oStr.Mid(5, 2).S2Int
                iDt = 1
                If sFmt.IsSP = True Then
                    sFmt = "yyyy/MM"
                End If
            ElseIf oStr.Len = 4 Then
                ' Four digits are read as MMdd. The year 2000 is a leap year, so "0229" is
                ' accepted.
                iYr = 2000 '年ダミー
                iMt = oStr.Left(2).S2Int
                iDt = oStr.Mid(3, 2).S2Int
                If sFmt.IsSP = True Then
                    sFmt = "MM/dd"
                End If
            Else
                Return wi_sSrc
            End If
            Dim oDate As Date
            Try
                oDate = New Date(iYr, iMt, iDt)
            Catch ex As Exception
                ' An impossible month or day throws, and the message lists the year, month and day
                ' that were tried.
                Throw New Exception("日付に変換できません。" & iYr & "," & iMt & "," & iDt)
            End Try
            ' This is a .NET custom date format, so "MM" means month, "mm" means minutes, and "/"
            ' writes the current culture's date separator.
            Return oDate.ToString(sFmt)
        Else
            Return wi_sSrc
        End If
    End Function
    ''' <summary>
    ''' 現在日時をyyyyMMddまたは書式に従った文字列で返す
    ''' </summary>
    ''' <param name="sFmt">NULL以外の場合、その書式で出力する
    '''  省略の場合 yyyyMMdd形式</param>
    ''' <returns>書式に従った現在日時の文字列</returns>
    ''' <remarks>yyyymmddの場合yyyymmddをかえす
    ''' </remarks>
    Public Shared Function Now(Optional ByVal sFmt As String = "yyyyMMdd HHmmss") As String
        ' Formats the local clock with the VB Format function. The default pattern gives, for
        ' example, "20070105 130409".
        Return Trim(Format(DateTime.Now, sFmt))
    End Function
    ''' <summary>
    ''' 文字列をCDates型に代入するための関数定義
    ''' </summary>
    ''' <param name="wSrc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal wSrc As String) As CDates
        ' Assigning a string to a CDates runs the checking constructor, so text that is not a date
        ' throws at the assignment.
        Return New CDates(wSrc)
    End Operator
    ''' <summary>
    ''' CDatesのインスタンスを文字列へ暗黙代入するための関数定義
    ''' </summary>
    ''' <param name="wSrc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal wSrc As CDates) As String
        ' Gives back the stored text unchanged, with no formatting.
        Return wSrc.Val
    End Operator
    ''' <summary>
    ''' Str型をCDates型に代入するための関数定義
    ''' </summary>
    ''' <param name="wSrc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal wSrc As Str) As CDates
        ' Like the string conversion, this one validates through the constructor.
        Return New CDates(wSrc.Val)
    End Operator
    ''' <summary>
    ''' CDatesのインスタンスをStr型へ暗黙代入するための関数定義
    ''' </summary>
    ''' <param name="wSrc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal wSrc As CDates) As Str
        Return New Str(wSrc.Val)
    End Operator
    ''' <summary>
    ''' &欄はstring型とみなす
    ''' </summary>
    ''' <param name="wSrc"></param>
    ''' <param name="wS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator &(ByVal wSrc As CDates, ByVal wS As String) As String
        ' Joins the raw stored text, so the output keeps whatever layout was stored.
        Return wSrc.Val & wS
    End Operator
    ''' <summary>
    ''' 日付比較
    ''' </summary>
    ''' <param name="wL"></param>
    ''' <param name="wR"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator >(ByVal wL As CDates, ByVal wR As String) As Boolean
        ' The comparison is on text, not dates, so values are ordered by date only when both sides
        ' use the same layout.
        If wL.Val > wR Then Return True
        Return False
    End Operator
    ''' <summary>
    ''' 日付比較
    ''' </summary>
    ''' <param name="wL"></param>
    ''' <param name="wR"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <(ByVal wL As CDates, ByVal wR As String) As Boolean
        ' Text comparison again, so mixing "yyyymmdd" with "yyyy/mm/dd" gives text order, not date
        ' order.
        If wL.Val < wR Then Return True
        Return False
    End Operator
    ''' <summary>
    ''' 値が空かどうかを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSP() As Boolean
        ' Blankness follows Str.IsSP applied to the stored text.
        Return Str.IsSP(Me.Val)
    End Function
    ''' <summary>
    ''' オブジェクトに現在日付をセット
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetNow()
        ' The text from the database call is stored through Val, so it is kept without the
        ' constructor's check.
        Val = CApp.DB.getSysDate("YYYY/MM/DD")
    End Sub
End Class
