#Region "Imports"
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
#End Region

''' <summary>
''' Wraps a TCP socket and sends one object per frame: a 4-byte length from BitConverter, then the
''' GZip-compressed BinaryFormatter bytes. Objects are received with getObjData (blocking) or with
''' BeginReceive and ReadCallback.
''' </summary>
Public Class CSocket
    Protected Const pC_iListenQueue As Integer = 100
    ''' <summary>
    ''' Arrays declared with this as their upper bound hold 10241 bytes, because a VB bound is
    ''' inclusive.
    ''' </summary>
    Protected Const pC_iBuffSize As Integer = 1024 * 10

    Protected p_oSocket As System.Net.Sockets.Socket
    Protected p_oBuff() As Byte
    Protected p_oReceiveCallBack As del_getObjCallBack

    Public Sub New()
        '通常利用のものがきた
        oSocket = New System.Net.Sockets.Socket( _
                        System.Net.Sockets.AddressFamily.InterNetwork, _
                        System.Net.Sockets.SocketType.Stream, _
                        System.Net.Sockets.ProtocolType.Tcp)

        oSocket.ReceiveBufferSize = pC_iBuffSize
        oSocket.SendBufferSize = pC_iBuffSize
    End Sub

    ''' <summary>
    ''' Wraps a socket returned by Accept; its buffer sizes are left as they are.
    ''' </summary>
    Public Sub New(ByVal oSrc As System.Net.Sockets.Socket)
        oSocket = oSrc
    End Sub

    '***********************************
    ' リッスンをかける
    '***********************************
    Public Sub Listen(ByVal wiPort As Integer)
        Dim oHostEntry As System.Net.IPHostEntry
        Dim oEndPoint As System.Net.EndPoint

        ' Binds to a localhost address, so only this machine can connect. If no IPv4 address is
        ' found, Array.Find returns Nothing and IPEndPoint throws.
        oHostEntry = System.Net.Dns.GetHostEntry("localhost")
        ' The socket is IPv4, so the host's first IPv4 address is taken.
        oEndPoint = New System.Net.IPEndPoint(Array.Find(oHostEntry.AddressList, Function(o) o.AddressFamily = Net.Sockets.AddressFamily.InterNetwork), wiPort)
        oSocket.Bind(oEndPoint)
        oSocket.Listen(pC_iListenQueue)
    End Sub

    '************************************
    '＊ソケットを受け付ける
    '************************************
    Public Function Accept() As CSocket
        Dim oSocket As System.Net.Sockets.Socket

        ' Blocks until a client connects.
        oSocket = Me.oSocket.Accept()

        Return New CSocket(oSocket)
    End Function

    '***************************
    ' データを受信する
    '***************************
    Public Function getData() As MemoryStream
        Dim iRet As Integer
        Dim oBin() As Byte
        Dim oRet As New MemoryStream
        Dim oCpr As Compression.GZipStream

        ReDim oBin(pC_iBuffSize)
        iRet = 0

        '生データ受信
        ReceiveWhole(oRet, oBin)


        '解凍（長さの 4 バイトの後から）
        oRet.Position = 4
        Dim oDecpr As New MemoryStream
        oCpr = New Compression.GZipStream(oRet, Compression.CompressionMode.Decompress)
        ReDim oBin(pC_iBuffSize)

        'Read メソッドで解凍データを復元します. Read メソッドは, 0 を返すまで繰り返し呼びます
        While True
            iRet = oCpr.Read(oBin, 0, oBin.Length)
            If iRet = 0 Then Exit While
            oDecpr.Write(oBin, 0, iRet)
        End While

        oCpr.Close()
        oRet.Close()
        oCpr.Dispose()
        oRet.Dispose()

        oDecpr.Position = 0

        Return oDecpr
    End Function

    '''<summary>
    ''' 一つのオブジェクトを全部受信する：先頭 4 バイトの長さ（sendData が書く）と、その長さ分の圧縮データ。
    ''' 次のオブジェクトのバイトは読まない。
    '''</summary>
    Protected Sub ReceiveWhole(ByVal oMemStr As MemoryStream, ByVal oBin() As Byte)
        Dim iLen As Integer = 4
        Dim iRet As Integer
        Do
            ' Reads the first 4 bytes as an Int32 in this machine's byte order, which matches
            ' sendData's GetBytes.
            If iLen = 4 AndAlso oMemStr.Length >= 4 Then iLen += BitConverter.ToInt32(oMemStr.ToArray(), 0)
            If oMemStr.Length >= iLen Then Exit Do
            ' Never asks for more than is still missing, e.g. 4 on an empty stream, so bytes of
            ' the next object stay in the socket.
            iRet = oSocket.Receive(oBin, CInt(Math.Min(oBin.Length, iLen - oMemStr.Length)), Net.Sockets.SocketFlags.None)
            ' A return of 0 means the peer closed, and the loop ends with whatever partial data it
            ' has.
            If iRet = 0 Then Exit Do
            oMemStr.Write(oBin, 0, iRet)
        Loop
    End Sub

    Public Function getObjData() As CNetBaseCls
        Dim oStream As MemoryStream
        Dim oFormatter As BinaryFormatter
        Dim oRet As Object

        oStream = getData()

        'デシリアライズ(バイナリ->オブジェクト)
        oFormatter = New BinaryFormatter
        oFormatter.Binder = New CNetBinder
        oRet = oFormatter.Deserialize(oStream)
        oStream.Close()
        oStream.Dispose()

        ' DirectCast throws InvalidCastException if the top object is not a CNetBaseCls.
        Return DirectCast(oRet, CNetBaseCls)
    End Function

    '************************************
    '*＊接続する
    '************************************
    Public Sub connect(ByVal wsHost As String, ByVal wiPort As Integer)

        Dim oHostEntry As System.Net.IPHostEntry
        Dim oEndPoint As System.Net.EndPoint

        oHostEntry = System.Net.Dns.GetHostEntry(wsHost)
        ' Takes the first IPv4 address from DNS, to match the InterNetwork socket.
        oEndPoint = New System.Net.IPEndPoint(Array.Find(oHostEntry.AddressList, Function(o) o.AddressFamily = Net.Sockets.AddressFamily.InterNetwork), wiPort)

        oSocket.Connect(oEndPoint)
    End Sub

    '************************************
    '＊データを送信する
    '************************************
    Public Sub sendData(ByVal woSndObj As Object)
        Dim oBuff() As Byte
        Dim oMemStr As MemoryStream
        Dim oCpr As Compression.GZipStream
        Dim oFormatter As BinaryFormatter
        Dim iRet As Integer

        'はじめにシリアライズしておく
        ReDim oBuff(pC_iBuffSize)
        oFormatter = New BinaryFormatter()
        oMemStr = New MemoryStream
        oFormatter.Serialize(oMemStr, woSndObj)

        '次に圧縮
        iRet = 0
        Dim oComprStr As New MemoryStream
        ' leaveOpen True keeps oComprStr usable after oCpr.Close, so it can be rewound and read.
        oCpr = New Compression.GZipStream(oComprStr, Compression.CompressionMode.Compress, True)
        oMemStr.Position = 0
        While True
            iRet = oMemStr.Read(oBuff, 0, oBuff.Length)
            If iRet = 0 Then Exit While '読み込みバイトデータがなくなったら抜ける
            oCpr.Write(oBuff, 0, iRet)
        End While
        oMemStr.Close()
        ' Closing the GZipStream flushes its last block, so oComprStr.Length is only final after
        ' this line.
        oCpr.Close()
        oComprStr.Position = 0

        '最後に送信（受け手が全部を受け取れるよう、先に長さを 4 バイトで）
        oSocket.Send(BitConverter.GetBytes(CInt(oComprStr.Length)))
        While True
            iRet = oComprStr.Read(oBuff, 0, oBuff.Length)
            If iRet = 0 Then Exit While '読み込みバイトデータがなくなったら抜ける
            oSocket.Send(oBuff, iRet, Net.Sockets.SocketFlags.None)
        End While

        oComprStr.Close()
        oCpr.Dispose()
        oComprStr.Dispose()
        oMemStr.Dispose()
    End Sub

    '************************************
    '* ソケットを閉じる
    '************************************
    Public Sub Close()
        oSocket.Close()
    End Sub

    '*************************************
    '* 接続相手の情報を取得する
    '*************************************
    Public Function RemoteEndPoint() As System.Net.EndPoint
        Return oSocket.RemoteEndPoint
    End Function

#Region "オブジェクトの受信"
    Public Delegate Sub del_getObjCallBack(ByVal oSock As CSocket, ByVal oObj As Object)

    Public Property oSocket() As System.Net.Sockets.Socket
        Get
            Return p_oSocket
        End Get
        Set(ByVal Value As System.Net.Sockets.Socket)
            p_oSocket = Value
        End Set
    End Property

    Public Property oBuff() As Byte()
        Get
            Return p_oBuff
        End Get
        Set(ByVal Value As Byte())
            p_oBuff = Value
        End Set
    End Property

    ''' <summary>
    ''' Asks for the 4 length bytes asynchronously; ReadCallback then reads the rest with blocking
    ''' calls. It serves a single object, since ReadCallback does not post another receive.
    ''' </summary>
    Public Sub BeginReceive(ByVal oCallBack As del_getObjCallBack)
        Dim oBuff(pC_iBuffSize) As Byte

        '受信用バッファを設定する
        Me.oBuff = oBuff
        oReceiveCallBack = oCallBack

        'データを受信する
        oSocket.BeginReceive( _
                  Me.oBuff, _
                  0, _
                  4, _
                  Net.Sockets.SocketFlags.None, _
                  AddressOf ReadCallback, _
                  Me)

    End Sub

    Public Sub ReadCallback(ByVal ar As System.IAsyncResult)
        ' AsyncState is the CSocket that BeginReceive passed as Me.
        Dim oSock As CSocket = CType(ar.AsyncState, CSocket)
        Dim bytesRead As Integer = 0
        Dim oMemStr As MemoryStream
        Dim oComprStr As MemoryStream
        Dim oCpr As Compression.GZipStream
        Dim oFormatter As BinaryFormatter
        Dim oRet As Object
        Dim sErr As String

        Try
            ' On failure the error is reported and the callback is never invoked.
            bytesRead = oSock.oSocket.EndReceive(ar)
        Catch ex As Exception
            sErr = "ソケットが閉じられました"
            CMsg.Errors(sErr)
            Exit Sub
        End Try

        'サーバーソケットが閉じられている場合（強制的に接続を解除した場合などに発生）
        'または、接続している側から切断された場合0がかえってくる
        If bytesRead = 0 Then
            sErr = "ソケットが切断されました"
            CMsg.Errors(sErr)
            oSock.Close()
            Exit Sub
        End If

        'データを追加
        oMemStr = New MemoryStream()
        ' The 1 to 4 bytes already read seed the stream; if fewer than 4 arrived, ReceiveWhole
        ' first reads the rest of the header.
        oMemStr.Write(oSock.oBuff, 0, bytesRead)

        'データを全部取得する（長さの 4 バイトの後から解凍）
        oSock.ReceiveWhole(oMemStr, oSock.oBuff)
        oMemStr.Position = 4

        '解凍
        oComprStr = New MemoryStream()
        oCpr = New Compression.GZipStream(oMemStr, Compression.CompressionMode.Decompress)
        ' Replaces the shared buffer with a fresh 10241-byte array for decompression.
        ReDim oSock.oBuff(pC_iBuffSize)
        'Read メソッドで解凍データを復元します. Read メソッドは, 0 を返すまで繰り返し呼びます
        While True
            bytesRead = oCpr.Read(oSock.oBuff, 0, oSock.oBuff.Length)
            If bytesRead = 0 Then Exit While
            oComprStr.Write(oSock.oBuff, 0, bytesRead)
        End While
        oCpr.Close()
        oMemStr.Close()
        oCpr.Dispose()
        oMemStr.Dispose()

        '最後にデシリアライズ
        oComprStr.Position = 0
        oFormatter = New BinaryFormatter
        oFormatter.Binder = New CNetBinder
        ' Errors here, such as a type refused by CNetBinder, are not caught, so the callback is
        ' skipped for that message.
        oRet = oFormatter.Deserialize(oComprStr)
        oComprStr.Close()
        oComprStr.Dispose()

        ' The callback runs on the thread that completed the receive, not on the thread that
        ' called BeginReceive.
        oSock.oReceiveCallBack.Invoke(oSock, oRet)
    End Sub

    Protected Property oReceiveCallBack() As del_getObjCallBack
        Get
            Return p_oReceiveCallBack
        End Get
        Set(ByVal Value As del_getObjCallBack)
            p_oReceiveCallBack = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Lets received data build only the types that the messages are made of: this library's
    ''' classes and enums, DataTable (with the Version it carries), and the plain value types and
    ''' strings, or arrays of these.
    ''' Any other type is refused.
    ''' </summary>
    Protected Class CNetBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Unwraps one array level, so "System.String[]" is checked as String and passes. A
        ''' String[][] is checked as String[] and is refused, as is any name Type.GetType cannot
        ''' resolve.
        ''' </summary>
        Public Overrides Function BindToType(ByVal wsAssemblyName As String, ByVal wsTypeName As String) As Type
            Dim oType As Type = Type.GetType(wsTypeName & ", " & wsAssemblyName)
            Dim oElm As Type = oType
            If Not IsNothing(oElm) AndAlso oElm.IsArray Then oElm = oElm.GetElementType()
            If IsNothing(oElm) OrElse Not (oElm.Assembly Is GetType(CSocket).Assembly OrElse oElm.IsPrimitive _
               OrElse oElm Is GetType(String) OrElse oElm Is GetType(Decimal) OrElse oElm Is GetType(DateTime) OrElse oElm Is GetType(Version) OrElse oElm Is GetType(DataTable)) Then
                Throw New System.Runtime.Serialization.SerializationException("受信できない型です。[" & wsTypeName & "]")
            End If
            Return oType
        End Function
    End Class
End Class
