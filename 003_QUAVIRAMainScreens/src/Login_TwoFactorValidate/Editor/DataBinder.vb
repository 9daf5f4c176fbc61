Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers

Namespace Login_TwoFactorValidate.Editor
  ''' <summary>
  ''' Tells the user where the access code comes from (the e-mail sent to the masked address, or the
  ''' authenticator app, with the set-up e-mail when it has just been sent) and for how long a trusted
  ''' device is remembered.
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

        .HeaderPanelSubTitleLabel.Caption = _cfg.SpawnParameters.CompositeUserName

        If _cfg.SpawnParameters.TwoFactorTypeID = TwoFactorType.AuthenticatorApp Then
          If _cfg.SpawnParameters.IsAppSetupTextVisible Then
            .MessageLabel.Caption = $"A set-up email has been sent to {_cfg.SpawnParameters.MaskedEmailAddress}. Scan its QR code with {RENNONOR.AuthenticatorAppName}, then enter the code that it shows."
          Else
            .MessageLabel.Caption = $"Enter the code shown in {RENNONOR.AuthenticatorAppName}."
          End If
        Else
          .MessageLabel.Caption = $"An access code has been sent to {_cfg.SpawnParameters.MaskedEmailAddress}. Enter it below."
        End If

        If _cfg.SpawnParameters.TwoFactorExpiryDays IsNot Nothing Then
          .IsTrustDeviceCheckBox_Label.Caption = $"Trust this device for {_cfg.SpawnParameters.TwoFactorExpiryDays} days:"
        End If

        .AccessCodeTextBox.Value = Nothing
        .IsTrustDeviceCheckBox.IsChecked = False
        _cfg.InitialControl = .AccessCodeTextBox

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
