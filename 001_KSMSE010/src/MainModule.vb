''' <summary>
''' Entry point: runs frmKSMSE010 only after CApp.Init succeeds for a PostgreSQL direct client, then
''' calls CApp.Term.
''' </summary>
Module MainModule
    '''<summary>担当マスタ保守の起動：DB 接続とセッション開始の後に画面を開き、閉じたら終了処理をする</summary>
    Sub Main()
        If Not CApp.Init(CApp.enum_SystemID.DirectClient, CApp.enum_DBType.PostgreSQL) Then Return
        Application.Run(New frmKSMSE010)
        CApp.Term()
    End Sub
End Module
