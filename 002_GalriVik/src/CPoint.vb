''' <summary>
''' Mutable point with public X and Y, defaulting to (0, 0).
''' </summary>
Public Class CPoint
    Public X As Double
    Public Y As Double

    Sub New()
        X = 0
        Y = 0
    End Sub

    Sub New(wX As Double, wY As Double)
        X = wX
        Y = wY
    End Sub

End Class
