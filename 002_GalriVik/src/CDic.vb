''' <summary>
''' 1キーでアクセスするリスト型
''' Add時にKeyを指定して登録する
''' Dictionaryは型指定なのでセットとした物、値から求めるキーは存在しない
''' </summary>
''' <typeparam name="TKEY"></typeparam>
''' <typeparam name="TVAL"></typeparam>
''' <remarks>
''' </remarks>
Public Class CDic(Of TKEY, TVAL)
    Inherits List(Of TVAL)
    ''' <summary>
    ''' キー情報
    ''' keyソート機能を実装するため、Dictionaryは参照でなく値を保持
    ''' </summary>
    ''' <remarks></remarks>
    Private p_oDic As New Dictionary(Of TKEY, Integer)

    ''' <summary>
    ''' キー情報プロパティ
    ''' </summary>
    ''' <value>
    ''' </value>
    ''' <returns>Keyをもとに参照されたObjectのインデックス情報
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property oDic() As Dictionary(Of TKEY, Integer)
        Get
            ' The dictionary is exposed and replaceable; its values must stay list positions of
            ' this instance, since Item and IndexOfKey read them directly.
            Return p_oDic
        End Get
        Set(ByVal value As Dictionary(Of TKEY, Integer))
            p_oDic = value
        End Set
    End Property
    ''' <summary>
    ''' アイテムの追加機能
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="item"></param>
    ''' <remarks>
    ''' </remarks>
    Public Overloads Sub Add(ByVal key As TKEY, ByVal item As TVAL)
        MyBase.Add(item)
        ' The stored index is the position just appended, Count - 1. Keys must be unique, since
        ' Dictionary.Add throws for a key already present.
        p_oDic.Add(key, Me.Count - 1)
    End Sub
    ''' <summary>
    ''' キーをもとにインデックスにアクセス
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <value>指定されたキーのもともとのアイテムを更新</value>
    ''' <returns>キーから求められるアイテム（値ではない）</returns>
    ''' <remarks>存在しないキーへのアクセスは例外を生じる
    ''' </remarks>
    Default Public Overloads Property Item(ByVal Key As TKEY) As TVAL
        Get

            ' An unknown key throws KeyNotFoundException.
            Return MyBase.Item(p_oDic(Key))
        End Get
        Set(ByVal value As TVAL)
            Try
                ' An unknown key is ignored here, unlike in the getter.
                MyBase.Item(p_oDic(Key)) = value
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' 通常のインデックスにアクセスする機能
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks>オーバーロードは不可
    ''' </remarks>
    Public Overloads Property Itembyindex(ByVal Index As Integer) As TVAL
        Get
            Return MyBase.Item(Index)
        End Get
        Set(ByVal value As TVAL)
            MyBase.Item(Index) = value
        End Set
    End Property
    ''' <summary>
    ''' キーからインデックスを求める
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IndexOfKey(ByVal key As TKEY) As Integer
        Return p_oDic.Item(key)
    End Function
    ''' <summary>
    ''' アイテムからキーを求める
    ''' </summary>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks>言い方を変えると値->キー</remarks>
    Public Function KeyFromItem(ByVal val As TVAL) As TKEY
        Dim oKey As TKEY
        ' Returns Nothing, the default of TKEY, when the item is absent; with equal items IndexOf
        ' finds the first, so that item's key is returned.
        If Contains(val) = False Then Return Nothing
        Dim index As Integer = IndexOf(val)
        For Each item As KeyValuePair(Of TKEY, Integer) In p_oDic
            If item.Value = index Then
                oKey = item.Key
                Exit For
            End If
        Next
        Return oKey

    End Function
    ''' <summary>
    ''' アイテムとキーの値をクリア
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Clear()
        MyBase.Clear()
        ' Both stores are cleared together so that no key points at a missing position.
        oDic.Clear()
    End Sub
    ''' <summary>
    ''' アイテムをもとにキーを求める
    ''' </summary>
    ''' <param name="oVal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getKey(ByVal oVal As TVAL) As TKEY
        Dim iIndex As Integer
        ' An absent item gives index -1, which no key holds, so Nothing is returned.
        iIndex = IndexOf(oVal)
        For Each item As KeyValuePair(Of TKEY, Integer) In Me.oDic
            If item.Value = iIndex Then
                Return item.Key
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' 指定キーを含むアイテムを削除
    ''' </summary>
    ''' <param name="sKey"></param>
    ''' <remarks>
    ''' </remarks>
    Public Sub RemovebyKey(ByVal sKey As TKEY)
        ' A missing key is ignored.
        If Me.oDic.ContainsKey(sKey) Then
            RemoveByIndex(Me.oDic(sKey))
        End If
    End Sub
    ''' <summary>
    ''' インデックスをもとに削除を行う
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <remarks></remarks>
    Public Sub RemoveByIndex(ByVal Index As Integer)
        Me.RemoveAt(Index)
        Dim oKey As TKEY
        Dim item As KeyValuePair(Of TKEY, Integer)
        For Each item In p_oDic.ToList()
            If item.Value = Index Then oKey = item.Key
            ' Later items moved up one place, so their keys follow them.
            If item.Value > Index Then p_oDic(item.Key) = item.Value - 1
        Next
        p_oDic.Remove(oKey)
    End Sub
    ''' <summary>
    ''' キーの存在をチェック
    ''' </summary>
    ''' <param name="oKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ContainsKey(ByVal oKey As TKEY) As Boolean
        Return Me.oDic.ContainsKey(oKey)
    End Function
End Class

''' <summary>
''' 機能拡張
''' </summary>
''' <remarks></remarks>
Public Class CList(Of TVAL)
    Inherits List(Of TVAL)
    ''' <summary>
    ''' ソートの方向を逆にしたリストを返す
    ''' </summary>
    ''' <remarks></remarks>
    Public Function sortReverse() As CList(Of TVAL)
        Dim list1 As New CList(Of TVAL)(Me)
        ' Sorts a copy; this list keeps its order.
        list1.Sort(AddressOf compare)
        Return list1
    End Function
    ''' <summary>
    ''' 文字列としてソートされる
    ''' </summary>
    ''' <param name="val1"></param>
    ''' <param name="val2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function compare(ByVal val1 As TVAL, ByVal val2 As TVAL) As Integer
        ' Negating StrComp sorts descending by text, not by value: 2, 9 and 10 come out as 9, 2,
        ' 10. An item that is Nothing throws on ToString.
        Return StrComp(val1.ToString, val2.ToString) * -1
    End Function
    ''' <summary>
    ''' コンストラクタの説明
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' コンストラクタ２の説明
    ''' </summary>
    ''' <param name="woSrc"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal woSrc As IEnumerable(Of TVAL))
        MyBase.New(woSrc)
    End Sub
End Class
