''' <summary>
''' A VScrollBar whose shadowed Maximum and Minimum forward to the base and then raise
''' evt_MaximunChanged or evt_MinimunCahnged with the bar as sender. Changes made through a
''' VScrollBar-typed reference bypass the shadowing and raise neither event.
''' </summary>
<ToolboxBitmap(GetType(System.Windows.Forms.VScrollBar))> _
Public Class CVscrollBar
  Inherits System.Windows.Forms.VScrollBar

#Region " Components "
  Public Event evt_MaximunChanged(ByVal sender As GalriVik.CVscrollBar)
  Public Event evt_MinimunCahnged(ByVal sender As GalriVik.CVscrollBar)
#End Region

#Region " Methods "

  Public Sub OnMaximunChanged()
    RaiseEvent evt_MaximunChanged(Me)

  End Sub

  Public Sub OnMinimunCahnged()
    RaiseEvent evt_MinimunCahnged(Me)
  End Sub
#End Region

#Region " Properties "
  Public Overloads Property Maximum() As Integer
    Get
      Return MyBase.Maximum
    End Get
    Set(ByVal value As Integer)
      MyBase.Maximum = value
      OnMaximunChanged()
    End Set
  End Property

  Public Overloads Property Minimum() As Integer
    Get
      Return MyBase.Minimum
    End Get
    Set(ByVal value As Integer)
      MyBase.Minimum = value
      OnMinimunCahnged()
    End Set
  End Property

#End Region

End Class
