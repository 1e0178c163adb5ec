' Event data that names the selected menu item as a string.
Namespace Events
Public Class MenuItemSelectedEventArgs
  Inherits EventArgs

#Region " Properties "

  Public Property MenuItem As String

#End Region 'Properties

#Region " Constructors "

  Public Sub New(menuItem As String)
    Me.MenuItem = menuItem
  End Sub

#End Region 'Constructors

End Class
End Namespace
