'===================================================
' 点群から 凸包を求める
'===================================================
Public Class CConvexHull

    ''' <summary>
    ''' Input points, kept unique by exact X and Y through addPoint.
    ''' </summary>
    Private m_points As New List(Of CPoint)
    Private m_faces As New List(Of CPoint)
    ''' <summary>
    ''' Points for findFarPoint to pass over; cleared at the start of each findConvexHull.
    ''' </summary>
    Private m_ignore As New List(Of CPoint)

    Public Sub New()
        clearPoints()
    End Sub

    Private Function ignore(oP As CPoint) As Boolean
        If m_ignore.IndexOf(oP) > 0 Then
            Return True
        End If
        Return False
    End Function

    ' srcとdstを結ぶ直線からもっとも距離があり<sld>を中心としたときの
    ' 角度が小さい点を検索する
    Private Function findFarPoint(src As CPoint, dst As CPoint) As CPoint

        Dim dMax As Double = 0
        Dim oFarPoint As CPoint = Nothing
        Dim dRadMin As Double = 2 * CMath.PI

        ' 空じゃない？のチェック（すでに SEARCHから外れてるし不要)

        For Each oP As CPoint In m_points
            ' 探索中の求心点はスルー
            If ignore(oP) Then
                Continue For
            End If

            ' sldを中心として dstを含む角度が180以上であれば凸包の点ではないので次へ
            Dim dRad As Double = CMath.rad(src, dst, src, oP)

            ' Candidates must lie strictly on one side of the directed edge src to dst, judged by
            ' the CMath.rad angle from src→dst to src→oP; collinear points and points on the other
            ' side are skipped.
            If Not (dRad > 0 And dRad < CMath.PI) Then
                Continue For
            End If
            If CMath.equals(dRad, 0) = True Or CMath.equals(dRad, CMath.PI) Then
                Continue For
            End If

            ' <sld>を通る直線から<oP>までの距離を求める
            ' <sld>を中心に傾きに沿って+、逆であれば-
            Dim dDistance As Double = 0.0

            Dim iYdif As Integer = 0
            ' Axis-parallel edges use a signed offset: src (0,0), dst (0,5), oP (-3,2) gives -1 *
            ' -3 = 3.
            If dst.X = src.X Then
                If (dst.Y - src.Y) > 0 Then
                    iYdif = -1
                Else
                    iYdif = 1
                End If
                dDistance = (iYdif) * (oP.X - src.X)

            ElseIf dst.Y = src.Y Then
                If (dst.X - src.X) > 0 Then
                    iYdif = 1
                Else
                    iYdif = -1
                End If

                dDistance = (iYdif) * (oP.Y - src.Y)
            Else
                ' C is the intercept of the line through oP parallel to the edge, and srcC is the
                ' intercept of the perpendicular through src; they meet at (x, y), whose distance
                ' from src equals oP's distance from the edge line. E.g. src (0,0), dst (1,1), oP
                ' (0,2): A = 1, C = 2, srcC = 0, (x, y) = (-1, 1), distance √2.
                Dim A As Double = (dst.Y - src.Y) / (dst.X - src.X)  ' 傾き
                Dim C As Double = oP.Y - A * oP.X
                Dim srcC As Double = src.Y + (src.X / A)

                Dim tmp As Double = Math.Pow(A, 2.0)
                Dim x As Double = (A * (-C + srcC)) / (1 + tmp)
                Dim y As Double = (C + tmp * srcC) / (1 + tmp)

                ' <sld>から垂線の座標(x, y)までの距離を求める
                dDistance = CMath.distance(src.X, src.Y, x, y)

            End If
            ' <dRad>が<dRadMin> か <dDistance>が <dMax>の時は上書き

            ' 一時的になかに入れるよう一式
            If CMath.equals(dDistance, 0) Then
                m_ignore.Add(oP)
            ElseIf dDistance > dMax Or (CMath.equals(dDistance, dMax) And dRad < dRadMin) Then
                dMax = dDistance
                oFarPoint = oP
                dRadMin = dRad
            End If

        Next oP

        m_ignore.Add(oFarPoint)

        Return oFarPoint
    End Function

    Public Sub clearPoints()


    End Sub

    ''' <summary>
    ''' Always returns True; a point with identical coordinates is not added again.
    ''' </summary>
    Public Function addPoint(wP As CPoint) As Boolean

        For Each oP As CPoint In m_points
            If oP.X = wP.X And oP.Y = wP.Y Then
                '同じ領域はなにもしない　追加したことする
                Return True
            End If
        Next

        m_points.Add(wP)
        Return True


    End Function

    Public Function addLatLngPoint(x As Double, y As Double) As Boolean


        Dim p As New CPoint()
        p.X = x 'lat
        p.Y = y 'lng
        addPoint(p)
    End Function

    Public Function sizePoints() As Integer
        Return m_points.Count
    End Function
    Public Function sizeFaces() As Integer
        Return m_faces.Count
    End Function

    ''' <summary>
    ''' Returns the live list, so a later findConvexHull clears and refills what the caller holds.
    ''' </summary>
    Public Function face() As List(Of CPoint)
        Return m_faces
    End Function

    ''' <summary>
    ''' Returns False when empty, and also False after copying the points as they are when there are
    ''' three or fewer.
    ''' </summary>
    Public Function findConvexHull() As Boolean

        Dim oSld As CPoint
        Dim dRadMin As Double
        Dim oP As CPoint
        Dim oLeft As CPoint
        Dim oFar As CPoint

        ' 以前のデータを削除する
        m_faces.Clear()
        m_ignore.Clear()

        If m_points.Count = 0 Then
            Return False
        End If

        If m_points.Count <= 3 Then
            For Each oP In m_points
                m_faces.Add(oP)
            Next oP
            Return False
        End If

        '最もyのちいさいのを_rTable.Pointsから検索する.それを最初のpへ
        oLeft = m_points(0)
        ' Start point: smallest Y, with ties going to the larger X, so (1,0) and (3,0) give (3,0).
        For Each oP In m_points
            If oP.Y < oLeft.Y Or ((oP.Y = oLeft.Y) And (oP.X > oLeft.X)) Then
                oLeft = oP
            End If
        Next oP
        m_ignore.Add(oLeft)

        oSld = New CPoint()
        dRadMin = 2 * CMath.PI        ' 最初の適当な最大値

        '_rP.Xから水平に伸びる半直線 (r) と _rP.X~srd までの直線とののなす角度 dRad を求める
        For Each oP In m_points
            ' CPoint has no Equals override, so only the oLeft object itself is skipped.
            If Equals(oLeft, oP) Then
                Continue For
            End If

            Dim dRad As Double = CMath.rad(oLeft, oP)

            ' 距離が遠い方を優先
            If dRad < dRadMin Or (CMath.equals(dRad, dRadMin) And (CMath.distance(oP, oLeft) > CMath.distance(oSld, oLeft))) Then
                dRadMin = dRad
                oSld = oP
            End If
        Next oP
        m_ignore.Add(oSld)

        ' <sRes> と <dSrd>を結ぶ直線から最も遠い点を探す

        '水平にのびる半直線と_srdPとres_X間の直線との成す角をスーパートライアングルとするべく、それが最大である点を第3の頂点とする
        oFar = findFarPoint(oLeft, oSld)

        m_faces.Add(oLeft)
        If Not IsNothing(oFar) Then
            m_faces.Add(oFar)
        End If
        m_faces.Add(oSld)

        ' An outside point Q of edge (i-1, i) is inserted at i and the shorter edge (i-1, Q) is
        ' searched again; when none is found, i advances. E.g. [L, F, S] becomes [L, Q, F, S],
        ' then L→Q is searched.
        Dim iCntP As Integer = 1
        While iCntP < m_faces.Count
            ' 前回の工程で追加された点から存在する次の点への線と
            ' この２点から外部にある点 
            ' を比較
            oP = findFarPoint(m_faces(iCntP - 1), m_faces(iCntP))
            If IsNothing(oP) Then
                iCntP += 1
            Else
                m_faces.Insert(iCntP, oP)
            End If
        End While

        Return True
    End Function


End Class
