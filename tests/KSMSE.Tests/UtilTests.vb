'''<summary>L11 ユーティリティ：文字列・数値・日付・辞書・暗号・パラメータファイル・凸包</summary>
Public Class UtilTests
    Public Sub New()
        Screen.Entry()
    End Sub

    <Fact>
    Public Sub Str_CountsShiftJisBytesAndCutsByBytes()
        ' Under Shift-JIS a half-width katakana counts one byte and a full-width one two, so "ｱA"
        ' is 2 and "アA" is 3; LeftB of 4 bytes keeps "アイ", MidB from byte 3 skips the two-byte ア,
        ' and InStrB reports the 1-based byte position 3.
        Assert.Equal(2, Str.LenB(New Str("ｱA")))
        Assert.Equal(3, Str.LenB(New Str("アA")))
        Assert.Equal("アイ", Str.LeftB(New Str("アイウ"), 4).Val)
        Assert.Equal("イウ", Str.MidB(New Str("アイウ"), 3).Val)
        Assert.Equal(3, Str.InStrB(New Str("アA"), New Str("A")))
        Assert.Equal({"a", "ab"}, {Str.TrimCRLF("a"), Str.TrimCRLF("ab" & vbCrLf)})
        ' The first value shows "ｶﾞ" joined into one full-width "ガ" while "ｳﾞ" becomes "ウﾞ"; the
        ' second shows the surrounding spaces trimmed.
        Assert.Equal({"ガウﾞ", "ｷﾔ"}, {Str.HK2WK(New Str("ｶﾞｳﾞ")).Val, Str.Youon2Normal(New Str(" ｷｬ ")).Val})
    End Sub

    <Fact>
    Public Sub Str_SetDBStr_QuotesAndDoublesQuotesAndKeepsBackslashes()
        ' Surrounding spaces are trimmed, the text is wrapped in single quotes and an inner quote
        ' is doubled.
        Assert.Equal("'it''s a b'", Str.setDBStr(New Str(" it's a b ")).Val)
        Assert.Equal("'C:\temp'", Str.setDBStr(New Str("C:\temp")).Val)
        ' The prefix and suffix go inside the quotes together with the value.
        Assert.Equal("'%ab%'", Str.setDBStr("%", New Str("ab"), "%").Val)
        ' Empty input gives a quoted single space, not two bare quotes.
        Assert.Equal({"'abc'", "' '"}, {Str.SetDBStrS(New Str("abc")).Val, Str.SetDBStrS(New Str("")).Val})
    End Sub

    <Fact>
    Public Sub Num_RoundsHalfAwayFromZeroAndCutsTowardZero()
        ' Halves round away from zero on both signs, and a negative digit count rounds to the left
        ' of the point: 1234 at -2 gives 1200.
        Assert.Equal(1.3, Num.Round(1.25, 1))
        Assert.Equal(-1.3, Num.Round(-1.25, 1))
        Assert.Equal(1200.0, Num.Round(1234, -2))
        ' RoundDown cuts toward zero, so -3.7 gives -3 and 1299 at -2 gives 1200.
        Assert.Equal(-3.0, Num.RoundDown(-3.7))
        Assert.Equal({2.0, -3.0, 1200.0}, {Num.RoundDown(2.96), Num.RoundDown(-3.96), Num.RoundDown(1299, -2)})
        ' The precision of 10 allows for binary floating-point error in 1.23.
        Assert.Equal(1.23, Num.RoundDown(1.2399, 2), 10)
        Assert.Equal(1.3, Num.RoundUp(1.21, 1))
        ' RoundUp moves away from zero: -1.21 goes to -1.3.
        Assert.Equal(-1.3, Num.RoundUp(-1.21, 1))
        ' Negative zero is written without a sign.
        Assert.Equal("0", Num.setDBNum(-0.0))
    End Sub

    <Fact>
    Public Sub CDates_ConvertsBetweenEraAndWesternYears()
        ' The year offset is shared state, so it is saved here and restored in Finally to keep
        ' other tests unaffected.
        Dim iOld As Integer = CDates.GetWarekiDiff()
        Try
            CDates.setWarekiDiff(1988)
            ' With offset 1988, year 19 maps to 2007, and the output keeps the input's form,
            ' digits only or with slashes.
            Assert.Equal("20070131", CDates.EmdToYmd(New CDates With {.sStr = New Str("190131")}).Val)
            Assert.Equal("2007/01/31", CDates.EmdToYmd(New CDates With {.sStr = New Str("19/01/31")}).Val)
            Assert.True(CDates.ChkLEDate(New Str("190228")))
            ' 2007 is not a leap year, so the 29th of February fails.
            Assert.False(CDates.ChkLEDate(New Str("190229")))
            Assert.True(CDates.EmdToYmd(New CDates()).IsSP())
            Assert.Equal({"190131", "19/01/31", "1901", "19/01"}, {CDates.YmdToEmd(New CDates("20070131")).Val, CDates.YmdToEmd(New CDates("2007/01/31")).Val, CDates.YmToEm(New CDates("200701")).Val, CDates.YmToEm(New CDates("2007/01")).Val})
            ' Converting to the era form and back gives the starting date.
            Assert.Equal("20070131", CDates.EmdToYmd(CDates.YmdToEmd(New CDates("20070131"))).Val)
            Assert.Equal("19/01/31", CDates.EFmt(CDates.YmdToEmd(New CDates("20070131")), "").Val)
        Finally
            CDates.setWarekiDiff(iOld)
        End Try
    End Sub

    <Fact>
    Public Sub CDates_ChecksWesternDatesAndMonths()
        ' Eight digits are checked as a full date and six as a year and month.
        Assert.True(CDates.ChkLDate(New Str("20080229")))
        Assert.False(CDates.ChkLDate(New Str("20070229")))
        Assert.True(CDates.ChkLDate(New Str("200702")))
        Assert.False(CDates.ChkLDate(New Str("200713")))
        Assert.True(CDates.ChkLDate(New Str("abc")))
        ' The constructor throws on an impossible date.
        Assert.Throws(Of Exception)(Function() New CDates("20071332"))
        Assert.Equal(New Date(2007, 1, 31), New CDates("20070131").ValDate)
        Assert.Equal("2007/01/31 15:04:05", New CDates With {.ValDate = New Date(2007, 1, 31, 15, 4, 5)}.Val)
    End Sub

    <Fact>
    Public Sub CDic_KeepsOrderAndFindsByKeyIndexAndItem()
        Dim o As New CDic(Of String, String)
        o.Add("a", "x")
        o.Add("b", "y")
        Assert.Equal("y", o("b"))
        Assert.Equal("x", o.Itembyindex(0))
        Assert.Equal("b", o.KeyFromItem("y"))
        Assert.Null(o.KeyFromItem("z"))
        ' Setting a missing key through the indexer adds nothing, as the count of 2 shows, while
        ' reading it throws.
        o("zz") = "ignored"
        Assert.Equal(2, o.Count)
        Assert.Throws(Of KeyNotFoundException)(Function() o("zz"))
        o.Add("c", "w")
        ' After removing "a", lookups by key still find the later entries.
        o.RemovebyKey("a")
        Assert.False(o.ContainsKey("a"))
        Assert.Equal({"y", "w"}, {o("b"), o("c")})
        Assert.Equal({3, 2, 1}, New CList(Of Integer)({1, 2, 3}).sortReverse().ToArray())
    End Sub

    <Fact>
    Public Sub CEncry_DecodeGivesBackWhatEncodeHid()
        Dim sEnc As String = CEncry.Encode("パスワードpwd123")
        Assert.NotEqual("パスワードpwd123", sEnc)
        Assert.Equal("パスワードpwd123", CEncry.Decode(sEnc))
        ' A one-character string also survives the round trip.
        Assert.Equal({"ksmse", "x"}, {CEncry.Decode(CEncry.Encode("ksmse")), CEncry.Decode(CEncry.Encode("x"))})
    End Sub

    <Fact>
    Public Sub CParaFile_SavesAndLoadsOnceThenTheFileIsGone()
        Dim oFile As New CParaFile()
        Dim oList As New SortedList(Of String, String) From {{"k1", "値1"}, {"k2", "v2"}}
        Assert.True(oFile.Save(oList))
        Dim oBack As New SortedList(Of String, String)
        Assert.True(oFile.Load(oBack))
        Assert.Equal("値1", oBack("k1"))
        Assert.Equal(2, oBack.Count)
        ' Loading removes the file, so saved values can be read back once.
        Assert.False(IO.File.Exists(oFile.sFileName))
        ' An empty file name makes Save report failure.
        Assert.False(New CParaFile With {.sFileName = ""}.Save(oList))
    End Sub

    <Fact>
    Public Sub CConvexHull_KeepsTheCornersAndDropsInnerPoints()
        Dim o As New CConvexHull
        For Each p In {New CPoint(0, 0), New CPoint(4, 0), New CPoint(4, 4), New CPoint(0, 4), New CPoint(2, 2), New CPoint(1, 3)}
            o.addPoint(p)
        Next
        Assert.True(o.findConvexHull())
        ' Corners are sorted as text because the order face returns is not checked; the inner
        ' points (2,2) and (1,3) must be absent.
        Dim oCorners = o.face().Select(Function(p) p.X & "," & p.Y).OrderBy(Function(s) s).ToArray()
        Assert.Equal({"0,0", "0,4", "4,0", "4,4"}, oCorners)
    End Sub
End Class
