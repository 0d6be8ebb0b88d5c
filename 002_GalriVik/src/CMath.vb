''' <summary>
''' Geometry helpers for CPoint coordinates: the direction angle of a point and the signed angle
''' between two lines, both folded into [0, 2π), a tolerance-based Double comparison, and Euclidean
''' distance from points or bare coordinates.
''' </summary>
Public Class CMath
    Public Const PI As Double = 3.141592653589793 ' 円周率       
    Private Const pC_dERR As Double = 0.000000000000001     'doubleの誤差範囲

    '------------------------------
    ' 2直線の交わる角

    '------------------------------
    '点の角度を出す関数
    Public Shared Function rad(src As CPoint, dst As CPoint) As Double
        ' Normalised to [0, 2π): a point straight below src gives -π/2, returned as 3π/2.
        Dim d As Double = Math.Atan2(CDbl(dst.Y - src.Y), CDbl(dst.X - src.X))
        If d < 0 Then
            d += 2 * PI
        End If
        Return d
    End Function

    ''' <summary>
    ''' Only each line's direction vector is used, so the two lines need not share a point or have
    ''' equal length.
    ''' </summary>
    Public Shared Function rad(src1 As CPoint, dst1 As CPoint, src2 As CPoint, dst2 As CPoint) As Double
        Dim oLine1 As CPoint
        Dim oLine2 As CPoint
        oLine1 = New CPoint(dst1.X - src1.X, dst1.Y - src1.Y)
        oLine2 = New CPoint(dst2.X - src2.X, dst2.Y - src2.Y)
        Dim s As Double = Math.Atan2(oLine1.X * oLine2.Y - oLine1.Y * oLine2.X, oLine1.X * oLine2.X + oLine1.Y * oLine2.Y)
        If s < 0 Then     ' atan2()は-πから+πを返すので
            s += 2 * PI
        End If
        Return s
    End Function

    Public Shared Function equals(v1 As Double, v2 As Double) As Boolean
        ' Fixed absolute tolerance of 1e-15, not scaled to the size of the values.
        If v1 - pC_dERR < v2 And v1 + pC_dERR > v2 Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function distance(v1 As CPoint, v2 As CPoint) As Double
        Return Math.Sqrt(Math.Pow((v1.X - v2.X), 2) + Math.Pow((v1.Y - v2.Y), 2))
    End Function


    ''' <summary>
    ''' Same formula as the CPoint overload, for callers that hold raw coordinates.
    ''' </summary>
    Public Shared Function distance(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Return Math.Sqrt(Math.Pow((x1 - x2), 2) + Math.Pow((y1 - y2), 2))
    End Function


End Class
