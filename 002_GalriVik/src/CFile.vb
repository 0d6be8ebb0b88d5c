''' <summary>
''' Guesses the encoding of a byte buffer and reads a whole text file into one string.
''' GetTextAllLine reads at most pC_iPreLoadByteCount + 1 bytes, passes exactly the bytes read to
''' GetCode, and uses Encoding.Default when GetCode returns Nothing. It then reads the file line by
''' line into a Str and trims the trailing CRLF. GetCode tests in a fixed order: control bytes, then
''' escape sequences, then Shift_JIS, EUC-JP and UTF-8 byte-pattern scores, and it returns a scored
''' encoding only when it has a strict winner.
''' </summary>
Public Class CFile

    '--
    ' private
    Private Const pC_iPreLoadByteCount As Integer = 1000 '先頭の数バイトを見て判断


    '------------------
    Public Shared Function GetCode(ByVal byts() As Byte) As System.Text.Encoding

        '--
        ' byts = テキストデータがまるごと入った配列

        Dim ii As Integer
        Dim bt1, bt2 As Byte

        ' 1. 調べるバイト数
        Dim iSearchByte As Integer = byts.Length

        ' 2. 制御文字(\0などnullは除く)がある場合は Unicodeと判定 (Unicode, UTF-16, UTF-32, )
        Dim iCntbCntrl As Integer = 0
        Dim iCntZeroUnicode As Integer = 0


        For ii = 0 To iSearchByte - 1
            ' Bytes 0–6, 0x7F or 0xFF count as control bytes. A zero byte that is neither first
            ' nor last and follows a byte up to 0x7F counts as UTF-16 LE evidence; e.g. 41 00 42
            ' 00 scores once, at index 1.
            If byts(ii) <= 6 OrElse byts(ii) = &H7FUI OrElse byts(ii) = &HFFUI Then ' nullが現われればJISではないと判定
                iCntbCntrl += 1
                '  Unicode LEならば lに文字コード、hに0が入る必要がある
                If iSearchByte - 1 > ii AndAlso byts(ii) = 0 AndAlso ii > 0 AndAlso byts(ii - 1) <= &H7F Then
                    iCntZeroUnicode += 1
                End If
            End If
        Next ii

        ' Control bytes without such a zero give Nothing rather than a guess.
        If iCntbCntrl > 0 Then
            If iCntZeroUnicode > 0 Then
                Return System.Text.Encoding.Unicode
            End If
            Return Nothing
        End If

        ' シフトバイトコードの検索
        For ii = 0 To iSearchByte - 2
            bt1 = byts(ii)
            bt2 = byts(ii + 1)
            ' An escape byte followed by a byte of 0x80 or more returns ASCII; followed by one of
            ' the listed sequences it selects code page 50220. Each length check keeps ii + k
            ' inside the array.
            If bt1 = &H1BUI Then
                If bt2 >= &H80UI Then
                    Return System.Text.Encoding.ASCII
                ElseIf iSearchByte - 2 > ii AndAlso bt2 = &H24UI AndAlso byts(ii + 2) = &H40UI Then 'JIS X 0208-1978
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf iSearchByte - 2 > ii AndAlso bt2 = &H24UI AndAlso byts(ii + 2) = &H42UI Then 'JIS X 0208-1983
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf iSearchByte - 5 > ii AndAlso bt2 = &H26UI AndAlso byts(ii + 2) = &H40UI AndAlso byts(ii + 3) = &H1BUI AndAlso byts(ii + 4) = &H24UI AndAlso byts(ii + 5) = &H42UI Then 'JIS X 0208-1990
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf iSearchByte - 3 > ii AndAlso bt2 = &H24UI AndAlso byts(ii + 2) = &H28UI AndAlso byts(ii + 3) = &H44UI Then 'JIS X 0212-1990
                    Return System.Text.Encoding.GetEncoding(50220)
                ElseIf iSearchByte - 2 > ii AndAlso bt2 = &H28UI Then
                    If byts(ii + 2) = &H42UI OrElse byts(ii + 2) = &H4AUI Then 'JIS X 0201ローマ字
                        Return System.Text.Encoding.GetEncoding(50220)
                    End If
                End If
                If iSearchByte - 2 > ii AndAlso bt2 = &H28UI AndAlso byts(ii + 2) = &H49UI Then 'JIS X 0201カタカナ
                    Return System.Text.Encoding.GetEncoding(50220)
                End If
            End If
        Next ii

        Dim iCountEUC As Integer = 0
        Dim iCountSJIS As Integer = 0
        Dim iCountUTF8 As Integer = 0

        ' SJIS 漢字コードの検索
        For ii = 0 To iSearchByte - 2
            bt1 = byts(ii)
            bt2 = byts(ii + 1)
            If ((bt1 >= &H81UI AndAlso bt1 <= &H9FUI) OrElse (bt1 >= &HE0UI AndAlso bt1 <= &HFCUI)) AndAlso ((bt2 >= &H40UI AndAlso bt2 <= &H7EUI) OrElse (bt2 >= &H80UI AndAlso bt2 <= &HFCUI)) Then
                iCountSJIS += 2
                ii = ii + 1
            End If
        Next ii

        ' EUC 漢字コードの検索
        For ii = 0 To iSearchByte - 2
            bt1 = byts(ii)
            bt2 = byts(ii + 1)
            If (bt1 >= &HA1UI AndAlso bt1 <= &HFEUI AndAlso bt2 >= &HA1UI AndAlso bt2 <= &HFEUI) OrElse (bt1 = &H8EUI AndAlso bt2 >= &HA1UI AndAlso bt2 <= &HDFUI) Then
                iCountEUC += 2
                ii = ii + 1
            ElseIf iSearchByte - 2 > ii AndAlso bt1 = &H8EUI AndAlso bt2 >= &HA1UI AndAlso bt2 <= &HFEUI AndAlso byts(ii + 2) >= &HA1UI AndAlso byts(ii + 2) <= &HFEUI Then
                iCountEUC += 3
                ii = ii + 2
            End If
        Next ii

        ' UTF8 漢字コードの検索
        For ii = 0 To iSearchByte - 2
            bt1 = byts(ii)
            bt2 = byts(ii + 1)
            If (bt1 >= &HC0UI AndAlso bt1 <= &HDFUI AndAlso bt2 >= &H80UI AndAlso bt2 <= &HBFUI) Then
                iCountUTF8 += 2
                ii = ii + 1
            ElseIf iSearchByte - 2 > ii AndAlso bt1 >= &HE0UI AndAlso bt1 <= &HEFUI AndAlso bt2 >= &H80UI AndAlso bt2 <= &HBFUI AndAlso byts(ii + 2) >= &H80UI AndAlso byts(ii + 2) <= &HBFUI Then
                iCountUTF8 += 3
                ii = ii + 2
            End If
        Next ii

        ' Ties and all-zero counts give Nothing. E.g. E3 81 82 scores Shift_JIS 2 (E3 81 as a
        ' pair), EUC 0 and UTF-8 3, so UTF-8 wins; plain ASCII scores 0 everywhere.
        If iCountEUC > iCountSJIS AndAlso iCountEUC > iCountUTF8 Then
            Return System.Text.Encoding.GetEncoding(51932)
        ElseIf iCountSJIS > iCountEUC AndAlso iCountSJIS > iCountUTF8 Then
            Return System.Text.Encoding.GetEncoding(932)
        ElseIf iCountUTF8 > iCountEUC AndAlso iCountUTF8 > iCountSJIS Then
            Return System.Text.Encoding.UTF8
        End If

        Return Nothing
    End Function

    '---------------------------------------------------
    Public Shared Function GetTextAllLine(wsFile As String) As String

        ' ファイル全ての内容を 1行にする
        ' LoadFromFile

        If System.IO.File.Exists(wsFile) = False Then
            ' A missing file is reported through CMsg.Errors and yields an empty string.
            Dim sMsg As String = "ファイルが見つかりません。" & wsFile
            CMsg.Errors(sMsg)
            Return ""
        End If


        Dim wfs As New System.IO.FileStream(wsFile, IO.FileMode.Open, IO.FileAccess.Read)
        ' The upper bound is pC_iPreLoadByteCount, so the buffer has 1001 elements.
        Dim aryByt(pC_iPreLoadByteCount) As Byte
        Dim iLoadLen As Integer = wfs.Read(aryByt, 0, aryByt.Length)
        wfs.Close()

        ' For an empty file iLoadLen is 0, giving a zero-length array, so GetCode returns Nothing
        ' and Encoding.Default is used.
        Dim aryCS(iLoadLen - 1) As Byte '()を宣言するときは要素数iLoadLenサイズで
        ' Only the bytes actually read are passed on, since trailing zero slots would count as
        ' control bytes and could turn the result into UTF-16 or Nothing.
        Array.Copy(aryByt, aryCS, iLoadLen)
        '= 取得したバイトを新しく作ったaryCSに戻す（いきなりReDimで０はだめ）
        Dim enc = GetCode(aryCS)
        If enc Is Nothing Then
            enc = System.Text.Encoding.Default
        End If
        Dim sAll As New GalriVik.Str
        ' This StreamReader constructor still honours a byte-order mark, which overrides enc.
        Dim cReader As System.IO.StreamReader = New System.IO.StreamReader(wsFile, enc)
        '  cReader.ReadLine()を使用してストリームのラインを読み取る
        Dim stLine As String
        '== Cr消しながら読み込み
        Do
            ' ReadLine returns Nothing at end of file, and the loop ends after one final AddwithCr
            ' call.
            stLine = cReader.ReadLine()
            sAll.AddwithCr(stLine)
        Loop Until stLine Is Nothing
        cReader.Close()

        '末尾のCRLFを消してから返す
        Return Str.TrimCRLF(sAll)

    End Function

End Class
