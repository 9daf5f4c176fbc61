' Builds and holds the controls and record values for a user editing screen, so a screen can take
' them from one object instead of creating them itself. The constructor creates every header,
' button and field control except the user-info header label. Each field gets a caption label,
' size limits and a required flag, and both control and label are bound to the "Admin" security
' group. The non-control properties carry the record's identity and flags; they start unset and
' are public, so whatever code loads the record fills them. All control properties are read-write,
' so a caller may replace a control after construction, and the settings made here then do not
' apply to the replacement.
Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Repositories
Imports CloudStreet.WinForms.Helpers

Namespace DBUser.Editor

''' <summary>
''' Only the three header label properties are tied to Interfaces.IFields by Implements clauses; the
''' buttons, fields and record values are reached through the class type itself.
''' </summary>
Public Class Fields
    Implements Interfaces.IFields

    ''' <summary>
    ''' Set once from the constructor argument; being ReadOnly, it cannot be reassigned after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        '/HEADER PANEL: --------------------------------------------------------------------------------------------------
        Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "User"}
        ' Gets no caption here, so any subtitle text must be set by a caller; its font call omits
        ' the second argument and so takes that method's default.
        Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        '/MAIN PANEL (LEFT):--------------------------------------------------------------------------------------------------
        'BUTTONS:
        Me.MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}

        ' Save and Delete are flagged as data actions and put in the "Admin" group, while the
        ' Close button above gets neither setting. All three buttons are 29 high against 23 for
        ' the fields, and none is a default tab stop.
        Me.MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

        Me.MainDeleteButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Delete", .DefaultTabStop = False}
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Admin"

        'FIELDS:
        Me.CurrentLocationIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrentLocationIDComboBox", .Height = 23}
        ' Each input control gets the "Admin" group plus a Disabled design permission type, while
        ' its label gets only the group; a new field should repeat the same pair of settings to
        ' match the others.
        Me.CurrentLocationIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        Me.CurrentLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        ' This combo box is not marked required and its caption has no asterisk. Captions end in "
        ' *" exactly for the controls created with IsRequired = True, so keep the two in step when
        ' changing either.
        Me.CurrentLocationIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Current Sale Depot:"}
        Me.CurrentLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' MaxLength caps each text box: 30 here, 100 for email, 50 for phone, 4 for initials and
        ' 25 for username; these are the only length rules set in this class.
        Me.DisplayNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "DisplayNameTextBox", .IsRequired = True, .MaxLength = 30, .Height = 23}
        Me.DisplayNameTextBox.ControlPermissions.SecurityGroup = "Admin"
        Me.DisplayNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.DisplayNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Display Name: *"}
        Me.DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        Me.EmailAddressTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        Me.EmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
        Me.EmailAddressTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.EmailAddressTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Email Address: *"}
        Me.EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        Me.IsAccountManagerCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsAccountManagerCheckBox", .Height = 23}
        Me.IsAccountManagerCheckBox.ControlPermissions.SecurityGroup = "Admin"
        Me.IsAccountManagerCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.IsAccountManagerCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Account Manager:"}
        Me.IsAccountManagerCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        Me.IsActiveCheckBox = New WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
        Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Admin"
        Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.IsActiveCheckBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Active?:"}
        Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Phone is the only text box created without IsRequired, and its caption accordingly has
        ' no asterisk.
        Me.OfficePhoneTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OfficePhoneTextBox", .MaxLength = 50, .Height = 23}
        Me.OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Admin"
        Me.OfficePhoneTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.OfficePhoneTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Office Phone:"}
        Me.OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        Me.UserInitialsTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserInitialsTextBox", .IsRequired = True, .MaxLength = 4, .Height = 23}
        Me.UserInitialsTextBox.ControlPermissions.SecurityGroup = "Admin"
        Me.UserInitialsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.UserInitialsTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Initials: *"}
        Me.UserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        Me.UserNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
        Me.UserNameTextBox.ControlPermissions.SecurityGroup = "Admin"
        Me.UserNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.UserNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Username: *"}
        Me.UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        Me.UserRoleIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "UserRoleIDComboBox", .IsRequired = True, .Height = 23}
        Me.UserRoleIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        Me.UserRoleIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Me.UserRoleIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "User Role: *"}
        Me.UserRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"
    End Sub

    ''' <summary>
    ''' Nullable, but every new instance starts at 385 rather than Nothing; it is not among the
    ''' IFields members implemented here.
    ''' </summary>
    Public Property AppScreenID As Integer? = 385

    Public Property HeaderPanelTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never creates this label, so it stays Nothing until other code assigns it,
    ''' and callers must check before using it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel() As WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel


    Public Property MainSaveButton() As WinForms.Controls.Buttons.Button
    Public Property MainCancelButton() As WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton() As WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' The values below hold no controls. They are nullable and start as Nothing, so code reading
    ''' them has to treat Nothing as "not set" rather than as zero, False or an empty string.
    ''' </summary>
    Public Property DBUserID() As Integer? = Nothing
    Public Property HasTwoFactor As Boolean? = Nothing
    Public Property IsSingleSignOn As Boolean? = Nothing
    ''' <summary>
    ''' These are separate properties from DBUserID and the email text box, so changing the current
    ''' values does not alter them.
    ''' </summary>
    Public Property PrevDBUserID() As Integer? = Nothing
    Public Property PrevEmailAddress() As String = Nothing
    Public Property IsWebUser() As Boolean? = Nothing

    ''' <summary>
    ''' Each field is a label and control pair assigned in the constructor. Replacing one through
    ''' these setters drops the permission, size and required settings made there unless the caller
    ''' sets them again.
    ''' </summary>
    Public Property CurrentLocationIDComboBox_Label() As WinForms.Controls.Labels.Label
    Public Property CurrentLocationIDComboBox() As WinForms.Controls.ComboBoxes.ComboBox

    Public Property DisplayNameTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property DisplayNameTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EmailAddressTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property EmailAddressTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property IsAccountManagerCheckBox_Label() As WinForms.Controls.Labels.Label
    Public Property IsAccountManagerCheckBox() As WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsActiveCheckBox_Label() As WinForms.Controls.Labels.Label
    Public Property IsActiveCheckBox() As WinForms.Controls.CheckBoxes.CheckBox

    Public Property OfficePhoneTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property OfficePhoneTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property UserInitialsTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property UserInitialsTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property UserNameTextBox_Label() As WinForms.Controls.Labels.Label
    Public Property UserNameTextBox() As WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property UserRoleIDComboBox_Label() As WinForms.Controls.Labels.Label
    ''' <summary>
    ''' This control is required like the text boxes marked with an asterisk, but no items are added
    ''' to it in this class, so a caller has to load the role list before a choice can be made.
    ''' </summary>
    Public Property UserRoleIDComboBox() As WinForms.Controls.ComboBoxes.ComboBox

End Class


End Namespace
