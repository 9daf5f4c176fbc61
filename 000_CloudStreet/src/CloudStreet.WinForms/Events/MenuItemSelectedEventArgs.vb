Namespace CloudStreet.WinForms.Events

  ''' <summary>The menu option chosen: its Name (the menu key).</summary>
  Public Class MenuItemSelectedEventArgs
    Inherits EventArgs

    Public Sub New(menuItem As String)
      Me.MenuItem = menuItem
    End Sub

    Public ReadOnly Property MenuItem As String
  End Class

End Namespace
