''' <summary>
''' Runs the framework as Server on Oracle, logs a trace and an error, and prints six columns from
''' the header row of delivery map 1. It then reads that map's child points of class 'SH' in
''' detail-number order into CMapPoint objects and a CConvexHull. The hull's face points are copied
''' into lstConvex, and CApp.Term ends the run.
''' </summary>
Public Class CMapPoint
    Public X As Double
    Public Y As Double
    Public Name As String
End Class
Module test
    Public Sub main()
        Dim lstPoint As New List(Of CMapPoint)
        Dim lstConvex As New List(Of CMapPoint)
        CApp.Init(CApp.enum_SystemID.Server, CApp.enum_DBType.Oracle)
        CMsg.Trace("dddd")
        Dim sErr As String = "err"
        CMsg.Errors(sErr)

        Dim idx As New Str("1")
        Dim sSql As New CSql
        sSql.Clear()
        sSql.Add("SELECT * FROM WK_配送地図")
        sSql.Add("WHERE 配送地図SEQ = " & Str.setDBStr("1"))

        ' A failed cursor open returns from main before CApp.Term runs.
        If CApp.DB.OpenCur(sSql, "DefCur") = False Then Exit Sub
        While CApp.DB.Fetch("DefCur")
            Debug.Print(CApp.Cols("販売店名称"))
            Debug.Print(CApp.Cols("販売店緯度"))
            Debug.Print(CApp.Cols("販売店経度"))
            Debug.Print(CApp.Cols("顧客名称"))
            Debug.Print(CApp.Cols("顧客緯度"))
            Debug.Print(CApp.Cols("顧客経度"))
        End While
        CApp.DB.CloseCur("DefCur")

        sSql.Clear()
        sSql.Add("SELECT 名称,緯度,経度 FROM WK_配送地図_CHILD")
        sSql.Add("WHERE 配送地図SEQ = " & idx.setDBStr)
        sSql.Add("AND 配送地図明細分類 = 'SH'")
        sSql.Add("ORDER BY 明細番号")
        If CApp.DB.OpenCur(sSql, "DefCur") = False Then Exit Sub

        Dim oCH As New CConvexHull
        While CApp.DB.Fetch("DefCur")
            Dim oTmp As New CMapPoint
            oTmp.Name = CApp.Cols("名称")
            ' X takes the 緯度 column and Y the 経度 column, in the same order they are passed to
            ' addLatLngPoint.
            oTmp.X = CApp.Cols("緯度").Num
            oTmp.Y = CApp.Cols("経度").Num
            lstPoint.Add(oTmp)

            oCH.addLatLngPoint(oTmp.X, oTmp.Y)
        End While
        CApp.DB.CloseCur("DefCur")

        ' If no hull is found, main returns without reaching CApp.Term.
        If oCH.findConvexHull() = False Then Exit Sub
        For Each p As CPoint In oCH.face()
            Dim oTmp As New CMapPoint
            oTmp.X = p.X
            oTmp.Y = p.Y

            lstConvex.Add(oTmp)
        Next

        CApp.Term(0)

    End Sub
End Module
