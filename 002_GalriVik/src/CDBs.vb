''' <summary>
''' Keeps IDB objects in a dictionary by key: AddDB registers one, GetDB returns it, and a duplicate
''' or missing key throws from the dictionary.
''' </summary>
Public Class CDBs
    Implements IDBs
    Private p_oDBs As Dictionary(Of String, IDB)

    Public Sub AddDB(ByRef sKey As String, ByVal oDB As IDB) Implements IDBs.AddDB
        p_oDBs.Add(sKey, oDB)
    End Sub

    Public Function GetDB(ByRef sKey As String) As IDB Implements IDBs.GetDB
        Return p_oDBs(sKey)
    End Function

    Public Sub New()
        p_oDBs = New Dictionary(Of String, IDB)
    End Sub
End Class
