Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers

Namespace DBUserPassword.Editor

''' <summary>
''' The password dialog's controls: the user name shown read-only, then the current (or temporary)
''' password, the new password and its confirmation. No security group: every user may change their own.
''' </summary>
Public Class Fields
    Implements Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "Change Password"}
        ' RefreshControls sets this caption to the user name.
        Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        ' Configuration.IsCancelButtonActive finds the Close button by the Name "CancelButton", so
        ' the two strings must match.
        Me.MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        ' Only Save is marked as a data action.
        Me.MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}

        ' The user name box gets MaxLength 25 and is ViewOnly, because RefreshControls fills it
        ' from the user's row.
        Me.UserNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .MaxLength = 25, .Height = 23, .DefaultTabStop = False}
        Me.UserNameTextBox.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ViewOnly
        Me.UserNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Username:"}

        ' The caption is set again by PostInitialise_Action, for a temporary password.
        Me.Enter_Current_PasswordTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Enter_Current_PasswordTextBox", .IsRequired = True, .IsPassword = True, .MaxLength = 128, .Height = 23}
        ' The trailing asterisk marks a required field, as on the other two password labels, whose
        ' boxes are all IsRequired with MaxLength 128.
        Me.Enter_Current_PasswordTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Enter Current Password: *"}

        ' All three password boxes share the same settings: required, IsPassword, MaxLength 128
        ' and Height 23.
        Me.UserPasswordTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserPasswordTextBox", .IsRequired = True, .IsPassword = True, .MaxLength = 128, .Height = 23}
        Me.UserPasswordTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Enter New Password: *"}

        Me.Confirm_New_PasswordTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Confirm_New_PasswordTextBox", .IsRequired = True, .IsPassword = True, .MaxLength = 128, .Height = 23}
        Me.Confirm_New_PasswordTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Confirm New Password: *"}
    End Sub

    Public Property AppScreenID As Integer? = Nothing

    Public Property HeaderPanelTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never creates this label, and the dialog's View does not place it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton() As WinForms.Controls.Buttons.Button
    Public Property MainCancelButton() As WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' DBUserID is set from SpawnParameters on the first load and replaced by the save's return
    ''' value. When it is Nothing, LoadScreenData clears the cache instead of fetching a row.
    ''' </summary>
    Public Property DBUserID() As Integer? = Nothing

    Public Property UserNameTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property UserNameTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property Enter_Current_PasswordTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property Enter_Current_PasswordTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property UserPasswordTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property UserPasswordTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property Confirm_New_PasswordTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property Confirm_New_PasswordTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

End Class

End Namespace
