Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace Login_Instance.Editor
''' <summary>
''' Holds the login dialog's controls and what MainForm reads back after it closes: the user name,
''' password and chosen app instance, and IsFullLogin (Alt+F5).
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds every control at construction, so View and the DataBinder can reach them through
    ''' Configuration.Fields without null checks. HeaderPanelUserInfoLabel, DatabaseName and
    ''' ServerName are not set here and start as Nothing.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Login"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow, .Caption = QUAVIRA.Common.Helpers.RENNONOR.AppDisplayName}

        ' Each button is 29 high. In View its cell has 10 top padding, so 10 + 29 = 39 fits inside
        ' the 40-high button row.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close"}
        MainCancelButton.Height = 29
        ' DefaultTabStop is switched off for the three buttons and the version box, but is left as
        ' it is for the username, password and instance inputs.
        MainCancelButton.DefaultTabStop = False

        MainSaveButton = New Button With {.Caption = "OK"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False

        ' The reset button's name comes from Constants.MAIN_PASSWORDRESETBUTTON rather than from a
        ' literal like the other controls.
        Main_PasswordResetButton = New Button With {.Name = Constants.MAIN_PASSWORDRESETBUTTON, .Caption = "Reset Password"}
        Main_PasswordResetButton.Height = 29
        Main_PasswordResetButton.DefaultTabStop = False

        ' IsRequired is set on exactly the three inputs whose label captions end in an asterisk:
        ' username, password and instance.
        UserNameTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "UserNameTextBox"}
        UserNameTextBox_Label = New Label With {.Caption = "Username: *"}

        ' IsPassword applies only to this box. On first load RefreshControls clears its Value to
        ' Nothing, while the username is refilled from the spawn parameters.
        PasswordNameTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "PasswordNameTextBox", .IsPassword = True}
        PasswordNameTextBox_Label = New Label With {.Caption = "Password: *"}

        AppInstanceComboBox = New ComboBox With {.IsRequired = True, .Name = "AppInstanceComboBox"}
        AppInstanceComboBox_Label = New Label With {.Caption = "Instance: *"}

        ' The version is shown only.
        VersionTextBox = New NonMaskedTextBox With {.Name = "VersionTextBox"}
        VersionTextBox.DefaultTabStop = False
        ' The ReadOnly runtime permission is what keeps the user from editing this box. It is also
        ' the only input without IsRequired.
        VersionTextBox.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        VersionTextBox_Label = New Label With {.Caption = "Version:"}

    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property Main_PasswordResetButton As Button

    Public Property UserNameTextBox_Label As Label

    Public Property UserNameTextBox As NonMaskedTextBox

    Public Property PasswordNameTextBox_Label As Label

    Public Property PasswordNameTextBox As NonMaskedTextBox

    Public Property AppInstanceComboBox_Label As Label

    Public Property AppInstanceComboBox As ComboBox

    Public Property VersionTextBox_Label As Label

    Public Property VersionTextBox As NonMaskedTextBox

    ''' <summary>
    ''' Nothing in this class assigns DatabaseName or ServerName, so they keep Nothing until
    ''' something sets them.
    ''' </summary>
    Public Property DatabaseName As String

    Public Property ServerName As String

    ' False until Alt+F5 asks for the full login; MainForm reads .Value after every Cancel.
    Public Property IsFullLogin As Boolean? = False

#End Region

End Class
End Namespace
