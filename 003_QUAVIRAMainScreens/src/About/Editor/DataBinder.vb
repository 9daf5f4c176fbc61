Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers

Namespace About.Editor
  ''' <summary>
  ''' Shows the application, its version, and the server, database and user of this session.
  ''' </summary>
  Public Class DataBinder

#Region " Public Interface "

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    ''' <summary>
    ''' Loads the five read-only values while event suppression is turned on, and turns it off
    ''' afterwards. It makes the Close button the control that gets focus first and leaves the
    ''' screen not dirty.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        .ApplicationTextBox.Value = RENNONOR.AppDisplayName
        .VersionTextBox.Value = VersionHelper.GetAssemblyVersionAsString()
        .ServerTextBox.Value = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Server
        .DatabaseTextBox.Value = RENNONOR.DataLayer.DBConnection.AppDbCredentials.Database
        ' Shows the current user as DisplayName (UserName, UserRole).
        .UserTextBox.Value = $"{WFSV.CurrentUser.DisplayName} ({WFSV.CurrentUser.UserName}, {WFSV.CurrentUser.UserRole})"
        _cfg.InitialControl = .MainCancelButton

        WFSV.IsSuppressEvents = False
        Me.IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Empty; ShowScreen calls it after Refresh has already loaded every value.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Private Members"

    Private ReadOnly _cfg As Configuration

#End Region

  End Class
End Namespace
