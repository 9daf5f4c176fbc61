Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Layout.Tabs

  ''' <summary>
  ''' One tab of a TabStrip: its key (Name), its caption and its permissions (Hidden hides the tab, a tab
  ''' below ReadOnly cannot be chosen, nor one the modal layer holds back: a dirty screen's other tabs).
  ''' </summary>
  Public Class Tab

    Private _caption As String

    Public Sub New()
      ControlPermissions = New ControlPermissions() With {.ApplyAction = AddressOf ShowPermission}
    End Sub

    Public Property Name As String

    Public Property Caption As String
      Get
        Return If(_caption, Name)
      End Get
      Set(value As String)
        _caption = value
        If Header IsNot Nothing Then Header.Text = Caption
      End Set
    End Property

    ''' <summary>The tab's key, as SelectedTab gives it.</summary>
    Public ReadOnly Property Text As String
      Get
        Return Name
      End Get
    End Property

    Public ReadOnly Property ControlPermissions As ControlPermissions

    ''' <summary>The tab's button in its strip's header.</summary>
    Friend Property Header As System.Windows.Forms.Button

    Friend ReadOnly Property IsSelectable As Boolean
      Get
        Return ControlPermissions.CurrentLevel >= PermissionType.ReadOnly AndAlso Not ControlPermissions.IsModal
      End Get
    End Property

    Private Sub ShowPermission(permission As PermissionType)
      If Header Is Nothing Then Exit Sub
      Header.Visible = (permission <> PermissionType.Hidden)
      Header.Enabled = IsSelectable
    End Sub

  End Class

End Namespace
