''' <summary>
''' Contract for a keyed collection of IDB objects: each is added under a string key and fetched
''' back by that key.
''' </summary>
Public Interface IDBs

    Sub AddDB(ByRef sKey As String, oDB As IDB)
    Function GetDB(ByRef sKey As String) As IDB

End Interface
