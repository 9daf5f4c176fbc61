Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers

Namespace DBUserRoleSecurity.Editor

''' <summary>
''' One role's permission on one security group: the role and group shown read-only, the permission chosen.
''' </summary>
Public Class Fields
    Implements Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every control is built once here. Controller attaches their events later, and View lays them
    ''' out.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title is fixed. DataBinder.RefreshControls fills the subtitle with the loaded role
        ' name.
        Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "Role Permission"}
        Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        ' Configuration.IsCancelButtonActive checks the Name "CancelButton", and ShowScreen makes
        ' this button the dialog's cancel button.
        Me.MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        ' The Save button and the permission combo both belong to the "Admin" security group, and
        ' ApplyInitialPermissions applies their permission types.
        Me.MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

        Me.UserRoleNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserRoleNameTextBox", .Height = 23, .DefaultTabStop = False}
        ' The role and group names are view-only and are filled only from the loaded row, so the
        ' combo holds the one value that Main_Save sends.
        Me.UserRoleNameTextBox.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.ViewOnly
        Me.UserRoleNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "User Role:"}

        Me.SecurityGroupNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SecurityGroupNameTextBox", .Height = 23, .DefaultTabStop = False}
        Me.SecurityGroupNameTextBox.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.ViewOnly
        Me.SecurityGroupNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Security Group:"}

        ' The combo is marked required, and the asterisk in its label caption shows that to the
        ' user.
        Me.PermissionTypeIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "PermissionTypeIDComboBox", .IsRequired = True, .Height = 23}
        Me.PermissionTypeIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        Me.PermissionTypeIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Permission: *"}
    End Sub

    Public Property AppScreenID As Integer? = Nothing

    Public Property HeaderPanelTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton() As WinForms.Controls.Buttons.Button
    Public Property MainCancelButton() As WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' This is copied from SpawnParameters on the first refresh. Nothing means no row is loaded,
    ''' and Main_Save then passes Nothing as the ID.
    ''' </summary>
    Public Property UserRoleSecurityID() As Integer? = Nothing

    Public Property UserRoleNameTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property UserRoleNameTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property SecurityGroupNameTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property SecurityGroupNameTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property PermissionTypeIDComboBox_Label() As WinForms.Controls.Labels.Label
    Public Property PermissionTypeIDComboBox() As WinForms.Controls.ComboBoxes.ComboBox

End Class

End Namespace
