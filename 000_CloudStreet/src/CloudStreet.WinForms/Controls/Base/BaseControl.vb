Imports CloudStreet.WinForms.Security

Namespace CloudStreet.WinForms.Controls.Base

  ''' <summary>
  ''' The base of every control of the framework: a UserControl that carries its ControlPermissions and
  ''' shows the current permission (hidden, disabled, read-only or enabled) when they are applied.
  ''' </summary>
  Public Class BaseControl
    Inherits UserControl

    Public Sub New()
      ControlPermissions = New ControlPermissions(Me) With {.ApplyAction = AddressOf ShowPermission}
      Height = 23
    End Sub

    Public ReadOnly Property ControlPermissions As ControlPermissions

    ''' <summary>Whether the control takes part in the tab order.</summary>
    Public Property DefaultTabStop As Boolean
      Get
        Return TabStop
      End Get
      Set(value As Boolean)
        TabStop = value
      End Set
    End Property

    ''' <summary>
    ''' Shows a permission on the control: Hidden hides it, Disabled disables it, ReadOnly lets it be read but
    ''' not changed (see ShowReadOnly), Enabled makes it usable.
    ''' </summary>
    Private Sub ShowPermission(permission As PermissionType)
      Visible = (permission <> PermissionType.Hidden)
      Enabled = (permission <> PermissionType.Disabled)
      ShowReadOnly(permission = PermissionType.ReadOnly)
    End Sub

    ''' <summary>While the screens load their controls (WFSV.IsSuppressEvents) the controls raise no value events.</summary>
    Protected Shared ReadOnly Property AreEventsSuppressed As Boolean
      Get
        Return Settings.WFSV.IsSuppressEvents
      End Get
    End Property

    ''' <summary>A control whose value can be changed shows read-only here; others are disabled instead.</summary>
    Protected Overridable Sub ShowReadOnly(isReadOnly As Boolean)
      If isReadOnly Then Enabled = False
    End Sub

  End Class

End Namespace
