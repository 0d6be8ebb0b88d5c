Option Strict On

Imports System
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Turns text into Base64 TripleDES ciphertext and back, with the key and IV both built from one
''' fixed string. The text is encoded as UTF-16 on both sides, so only strings produced by Encode
''' can be passed to Decode.
''' </summary>
Public Class CEncry


    ' パスワードの基になる文字列
    Private Const pC_sKeyString = "YOUR_TRIPLEDES_KEY"


    ''' <summary>
    ''' Builds iBitSize / 8 characters by cycling through sKey, then converts them to UTF-8. For 128
    ''' bits and the key "abc" this gives "abcabcabcabcabca". The byte count equals the character
    ''' count only when every character is one byte in UTF-8.
    ''' </summary>
    Private Shared Function MakeByteArray(ByVal iBitSize As Integer, ByVal sKey As String) As Byte()

        Dim oStr As New Str
        Dim ii As Integer

        ii = 0
        Dim sKeyStr As New Str(sKey)
        ' CInt of a division rounds, but sizes that are whole multiples of 8, as passed here,
        ' divide exactly.
        For jj As Integer = 0 To CInt(iBitSize / 8) - 1
            oStr.Add(sKeyStr.Mid(ii + 1, 1))
            ii += 1
            If ii > sKeyStr.Len - 1 Then
                ii = 0
            End If
        Next

        Return Encoding.UTF8.GetBytes(CStr(oStr))
    End Function

    ''' <summary>
    ''' MinSize is the smallest legal TripleDES key size, 128 bits, so the key text is 16 characters
    ''' long.
    ''' </summary>
    Shared Function Encode(ByVal wi_sSrc As String) As String

        ' 文字列をバイト配列に変換
        Dim plain As Byte() = Encoding.Unicode.GetBytes(wi_sSrc)

        ' TripleDESCryptoServiceProviderオブジェクトの作成
        Dim des As New TripleDESCryptoServiceProvider()

        '共有鍵を作成する(des.Key)
        Dim key As Byte() = MakeByteArray(des.LegalKeySizes(0).MinSize, pC_sKeyString)

        '初期化ベクタを作成する(des.IV)
        Dim iv As Byte() = MakeByteArray(des.LegalKeySizes(0).MinSize, pC_sKeyString)


        ' Closing cryptStream writes the final padded block into ms. MemoryStream.ToArray still
        ' works after ms is closed, which is why the cipher is read last.
        Dim ms As New MemoryStream()

        'CryptoStreamオブジェクトの作成
        Dim cryptStream As New CryptoStream(ms, _
            des.CreateEncryptor(key, iv), CryptoStreamMode.Write)
        '書き込む
        cryptStream.Write(plain, 0, plain.Length)
        ' 閉じる
        cryptStream.Close()

        '閉じる
        ms.Close()
        '暗号化されたデータを取得
        Dim cipher As [Byte]() = ms.ToArray()


        ' Base64: every cipher byte survives the round trip and the text sits in XML.
        Return Convert.ToBase64String(cipher)
    End Function
    ''' <summary>
    ''' FromBase64String throws on text that is not Base64, and closing the CryptoStream throws when
    ''' the padding does not check out. Decode therefore fails on anything not made by Encode.
    ''' </summary>
    Shared Function Decode(ByVal wi_sSrc As String) As String
        ' Base64 の文字列をバイト配列に変換
        Dim cipher As Byte() = Convert.FromBase64String(wi_sSrc)

        'TripleDESCryptoServiceProviderオブジェクトの作成
        Dim des As New TripleDESCryptoServiceProvider()

        '共有鍵を作成する(des.Key)
        Dim key As Byte() = MakeByteArray(des.LegalKeySizes(0).MinSize, pC_sKeyString)

        '初期化ベクタを作(des.IV)
        Dim iv As Byte() = MakeByteArray(des.LegalKeySizes(0).MinSize, pC_sKeyString)

        ' Same stream order as Encode: closing cryptStream flushes the last block before
        ' ms.ToArray reads it.
        Dim ms As New MemoryStream()
        'CryptoStreamオブジェクトの作成
        Dim cryptStream As New CryptoStream(ms, _
            des.CreateDecryptor(key, iv), CryptoStreamMode.Write)
        '書き込む
        cryptStream.Write(cipher, 0, cipher.Length)
        '閉じる
        cryptStream.Close()

        '閉じる
        ms.Close()

        'デコードされたデータを取得する
        Dim plain As [Byte]() = ms.ToArray()

        ' UTF-16 matches the encoding Encode applied before encrypting.
        Return Encoding.Unicode.GetString(plain)
    End Function
End Class
