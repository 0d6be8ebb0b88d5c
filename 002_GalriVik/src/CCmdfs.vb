''' <summary>
''' Keeps a set of CCmdf entries keyed by integer ID, each built in add from an ID, a name and a
''' CCmdf.del_FK_Func delegate, and reached by key through the default item property. setEnabled
''' walks keys 1 to 12 and skips any key not present. Each present key is disabled first and then
''' enabled only if the flag string has "1" at that position. For example, "101" enables keys 1 and
''' 3 and disables key 2, and keys 4 to 12 end up disabled because Mid past the end of the string
''' returns an empty string.
''' </summary>
Public Class CCmdfs
    Private p_oCmdfs As New CDic(Of Integer, CCmdf)
    Public Property oCmdfs() As CDic(Of Integer, CCmdf)
        Get
            Return p_oCmdfs
        End Get
        Set(ByVal Value As CDic(Of Integer, CCmdf))
            p_oCmdfs = Value
        End Set
    End Property
    Public Sub clear()
        p_oCmdfs.Clear()
    End Sub
    Public Sub add(ByVal wiID As Integer, ByVal wsFKName As String, ByVal woFKFunc As CCmdf.del_FK_Func)
        oCmdfs.Add(wiID, New CCmdf(wiID, wsFKName, woFKFunc))
    End Sub

    Default Public ReadOnly Property item(ByVal wiIndex As Integer) As CCmdf
        Get
            Return oCmdfs(wiIndex)
        End Get
    End Property

    ''' <summary>
    ''' Set the enabled in Cmdfs by Flag String
    ''' </summary>
    Public Sub setEnabled(ByVal wsFlg As String)
        For I As Integer = 1 To 12
            If Not oCmdfs.ContainsKey(I) Then Continue For
            oCmdfs(I).enabled = False
            If Mid(wsFlg, I, 1) = "1" Then oCmdfs(I).enabled = True
        Next
    End Sub
End Class
