Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace Login_TwoFactorValidate.Editor
''' <summary>
''' Holds the access code entry; MainForm reads AccessCodeTextBox.Value and IsTrustDeviceCheckBox.IsChecked.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    ''' <summary>
    ''' This is the back-reference to the owning Configuration. The constructor stores it but builds
    ''' the controls on its own.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Configuration.Initialise creates Fields first. Controller then attaches handlers to the OK
    ''' button, the cancel button and the code box created here, so every one of them must exist
    ''' when the constructor returns.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Two Factor Authentication"}
        ' The subtitle is left without a caption here. DataBinder.RefreshControls fills it with
        ' the spawn parameters' CompositeUserName.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
        MainCancelButton.Height = 29
        MainCancelButton.DefaultTabStop = False

        ' Configuration.ShowScreen makes this and MainCancelButton the form's accept and cancel
        ' buttons, so Enter and Escape reach them.
        MainSaveButton = New Button With {.Caption = "OK"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False

        ' Where the code comes from; it wraps over several lines.
        MessageLabel = New Label With {.AutoSize = False, .TextAlignment = ContentAlignment.TopLeft}

        ' IsRequired matches the asterisk in the label's caption. RefreshControls resets Value to
        ' Nothing on the first load.
        AccessCodeTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "AccessCodeTextBox"}
        AccessCodeTextBox_Label = New Label With {.Caption = "Access Code: *"}

        IsTrustDeviceCheckBox = New CheckBox With {.Name = "IsTrustDeviceCheckBox", .IsChecked = False}
        ' This caption is the fallback. RefreshControls replaces it with the day count whenever
        ' TwoFactorExpiryDays has a value.
        IsTrustDeviceCheckBox_Label = New Label With {.Caption = "Trust this device:"}

    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property MessageLabel As Label

    Public Property AccessCodeTextBox_Label As Label

    Public Property AccessCodeTextBox As NonMaskedTextBox

    Public Property IsTrustDeviceCheckBox_Label As Label

    Public Property IsTrustDeviceCheckBox As CheckBox

#End Region

End Class
End Namespace
