Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace Login_TwoFactor.Editor
  ''' <summary>
  ''' Fills the choice of second factor. The database is not open yet at this point of the login, so the
  ''' list is the fixed TwoFactorType values; the caller's type is chosen first.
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

        Dim dtTwoFactorTypes As New DataTable
        dtTwoFactorTypes.Columns.Add(New DataColumn("TWOFACTORTYPEID", GetType(Int32)))
        dtTwoFactorTypes.Columns.Add(New DataColumn("TWOFACTORTYPENAME", GetType(String)))
        dtTwoFactorTypes.Rows.Add(TwoFactorType.Email, "Email")
        dtTwoFactorTypes.Rows.Add(TwoFactorType.AuthenticatorApp, "Authenticator App")
        .TwoFactorTypeIDComboBox.Initialize(dtTwoFactorTypes, "TWOFACTORTYPEID", "TWOFACTORTYPENAME")

        If _cfg.SpawnParameters.TwoFactorTypeID IsNot Nothing Then
          .TwoFactorTypeIDComboBox.SelectedValue = _cfg.SpawnParameters.TwoFactorTypeID
        Else
          .TwoFactorTypeIDComboBox.SelectedValue = TwoFactorType.Email
        End If
        _cfg.InitialControl = .TwoFactorTypeIDComboBox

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
