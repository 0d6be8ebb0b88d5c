Imports System.Drawing
''' <summary>
''' プログレスバー
''' </summary>
''' <remarks></remarks>
<ToolboxBitmap(GetType(System.Windows.Forms.ProgressBar))> _
Public Class CPgBar
    Inherits ProgressBar

    ''' <summary>
    ''' カウント数
    ''' </summary>
    ''' <remarks></remarks>
    Private dPgBarCurCnt As Double
    ''' <summary>
    ''' メインのプログレスバー　コントロール
    ''' </summary>
    ''' <remarks></remarks>


    ''' <summary>
    ''' プログレスバー上限数
    ''' </summary>
    ''' <remarks></remarks>
    Private dPgBarTotalCnt As Double

    ''' <summary>
    ''' グループ
    ''' </summary>
    ''' <remarks></remarks>
    Private Class CPgBar_Group

        ''' <summary>
        ''' Prg Group
        ''' </summary>
        ''' <remarks></remarks>
        Public sGroup As String

        ''' <summary>
        ''' Group　カウント数
        ''' </summary>
        ''' <remarks></remarks>
        Public dCnt As Double

        ''' <summary>
        ''' ウエイト　1から100の中の数値
        ''' </summary>
        ''' <remarks></remarks>
        Public dWait As Double

        ''' <summary>
        ''' グループ数　カウント数　＊　アップカウント数
        ''' </summary>
        ''' <remarks></remarks>
        Public dGroupCnt As Double
        ''' <summary>
        ''' アップカウント　カウントごとに何カウント　＊　ウエイト
        ''' </summary>
        ''' <remarks></remarks>
        Public dUpCnt As Double

    End Class

    ''' <summary>
    ''' プログレスバーのグループ
    ''' </summary>
    ''' <remarks></remarks>
    Dim oGroupCollection As New CDic(Of String, CPgBar_Group)
    ''' <summary>
    ''' Value holds a percentage from 0 to 100, whatever the group counts are.
    ''' </summary>
    Public Sub New()
        Minimum = 0
        Maximum = 100
        Value = 0

        dPgBarTotalCnt = 0
        dPgBarCurCnt = 0

    End Sub


    ''' <summary>
    ''' Group　追加
    ''' </summary>
    ''' <param name="wi_sGroup">グループ</param>
    ''' <param name="wi_dCnt">カウント数</param>
    ''' <param name="wi_dWait">ウエイト数</param>
    ''' <remarks></remarks>
    Public Sub AddGroup(ByRef wi_sGroup As String, ByRef wi_dCnt As Double, Optional ByRef wi_dWait As Double = 100)
        ' A weight of 100 makes each count one unit. For example, 50 counts at weight 40 give a
        ' step of 0.4 and a group total of 20, which is added to the bar total.
        Dim o As New CPgBar_Group
        o.sGroup = wi_sGroup
        '数量
        o.dCnt = wi_dCnt

        'ウエイト
        o.dWait = wi_dWait

        'アップカウントの数
        o.dUpCnt = 1 * (wi_dWait / 100)

        'グループ数　＝　カウント数　＊　アップカウント数
        o.dGroupCnt = wi_dCnt * o.dUpCnt

        'コレクションに追加
        oGroupCollection.Add(wi_sGroup, o)

        'バーの数量アップ
        Me.dPgBarTotalCnt = dPgBarTotalCnt + o.dGroupCnt
    End Sub

    Dim p_sCurGroup As String
    ''' <summary>
    ''' カウントアップ
    ''' </summary>
    ''' <param name="wi_sGroup">グループ</param>
    ''' <remarks></remarks>
    Public Sub CountUp(ByRef wi_sGroup As String)
        Dim dCountupNum As Double
        ' The first call starts from its own group's step and does not add earlier groups.
        If Str.IsSP(p_sCurGroup) Then
            '一番最初のグループ
            p_sCurGroup = wi_sGroup
            dCountupNum = oGroupCollection(wi_sGroup).dUpCnt


        ElseIf p_sCurGroup <> wi_sGroup Then
            'グループが前のグループと異なる　

            'カレントグループのインデックス
            Dim iCurGIdx As Integer = oGroupCollection.IndexOfKey(wi_sGroup)

            '前のグループ数を加算する
            For i As Integer = 0 To iCurGIdx - 1
                dCountupNum += oGroupCollection.Itembyindex(i).dGroupCnt
            Next

            p_sCurGroup = wi_sGroup
            dCountupNum += oGroupCollection(p_sCurGroup).dUpCnt

        Else
            '前のグループと同じ
            dCountupNum = dPgBarCurCnt + oGroupCollection(p_sCurGroup).dUpCnt

        End If

        dPgBarCurCnt = dCountupNum

        '値 = 現在の値 * 100 / 最大値
        Dim dPg As Double
        ' There must be at least one group with a nonzero count and weight, otherwise the total is
        ' 0 and the ratio is not finite. For example, 5 of 20 gives 25. The clamp keeps overshoot
        ' from rounding within Maximum.
        dPg = 100 * dPgBarCurCnt / dPgBarTotalCnt
        If dPg > 100 Then
            dPg = 100
        End If

        Value = dPg

        ' This lets the bar repaint during a long loop on the UI thread, but other queued events
        ' can also run here.
        Application.DoEvents()
    End Sub
End Class
