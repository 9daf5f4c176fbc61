Imports CloudStreet.WinForms.Settings

Namespace Login_Instance.Editor
  ''' <summary>
  ''' Fills the login dialog from its spawn parameters. Nothing is saved here: MainForm reads the fields
  ''' once the dialog closes.
  ''' </summary>
  Public Class DataBinder

#Region " Public Interface "

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      Me.IsDirty = False
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          .UserNameTextBox.Value = _cfg.SpawnParameters.UserName
          .PasswordNameTextBox.Value = Nothing
        End If

        WFSV.IsSuppressEvents = False
        Me.IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Private Members"

    Private ReadOnly _cfg As Configuration

#End Region

  End Class
End Namespace
