Imports System.Windows.Forms
''' <summary>
''' Binds a function-key number and label to a delegate and, once oCtl is assigned, to a button.
''' </summary>
Public Class CCmdf
    Public iID As Integer
    Public sFKName As String
    Public Delegate Sub del_FK_Func()
    ''' <summary>
    ''' Delegate run for this key; the parameterless constructor leaves it as Nothing.
    ''' </summary>
    Public oFKFunc As del_FK_Func
    Public oCtl As CButton

    Public Sub New()
        iID = 0
        sFKName = ""
        oFKFunc = Nothing
    End Sub

    Public Sub New(ByVal wiID As Integer, ByVal wsFKName As String, ByVal woFKFunc As del_FK_Func)
        iID = wiID
        sFKName = wsFKName
        oFKFunc = woFKFunc
    End Sub

    ''' <summary>
    ''' Without a button, enabled reads False and text reads an empty string, and setting either one
    ''' does nothing.
    ''' </summary>
    Property enabled() As Boolean
        Get
            If IsNothing(oCtl) Then Return (False)
            Return oCtl.Enabled
        End Get
        Set(ByVal value As Boolean)
            If Not IsNothing(oCtl) Then oCtl.Enabled = value
        End Set
    End Property

    Property text() As String
        Get
            If IsNothing(oCtl) Then
                Return ""
            Else
                Return oCtl.Text
            End If
        End Get

        Set(ByVal value As String)
            If Not IsNothing(oCtl) Then oCtl.Text = value
        End Set
    End Property

End Class
