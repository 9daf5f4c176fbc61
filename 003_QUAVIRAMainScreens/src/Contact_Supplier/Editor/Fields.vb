' Builds and holds every control of an editor screen for a supplier's contact, so a host form can
' lay them out and bind them. The constructor creates all the controls up front: two header
' labels, the Close, Save and Delete buttons, and one input control plus one caption label for
' each contact field. Every data control and its label is put in the "Contacts" security group.
' Only the input controls are also marked Invisible as their design permission type. Nullable ID
' and flag properties carry the record's context and all start as Nothing.
Namespace Contact_Supplier.Editor

    ''' <summary>
    ''' Only the three header labels are exposed through IFields; the buttons, the fields and the
    ''' context values are plain public properties that a consumer must reach through this concrete
    ''' class.
    ''' </summary>
    Public Class Fields : Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Keeps the configuration passed in at construction; being ReadOnly, it cannot be replaced
        ''' after the constructor has run.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Every control property is filled in here, so a consumer can use them as soon as the
        ''' object exists. The one exception is HeaderPanelUserInfoLabel, which stays Nothing until
        ''' a caller assigns it.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title is fixed text at font size 14 in white. The subtitle below is size 12 in
            ' yellow and gets no caption, so its text is left for other code to set.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Contact (Supplier)"
            }

            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow
            }

            ' Close is the only button without IsDataAction and without a security group. It can
            ' therefore stay usable when the Contacts permissions would restrict Save and Delete.
            ' It is also the only button given a Name.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False}

            ' Save and Delete share the same shape: IsDataAction is True, the height is 29 to
            ' match Close, and DefaultTabStop is False.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}

            ' The security group is set after construction rather than inside the With block. A VB
            ' object initializer can only assign direct members, not the nested
            ' ControlPermissions.SecurityGroup path. The same two-step pattern repeats for every
            ' control below.
            MainSaveButton.ControlPermissions.SecurityGroup = "Contacts"

            MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False}

            MainDeleteButton.ControlPermissions.SecurityGroup = "Contacts"

            ' MaxLength is 100 for the email address. It is 50 for the names, phone numbers and
            ' position, and 250000 for the notes. Any change here should match the storage that
            ' receives these values.
            EmailAddressTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "EmailAddressTextBox",
                .MaxLength = 100,
                .Height = 23}
            EmailAddressTextBox.ControlPermissions.SecurityGroup = "Contacts"
            ' Each input control gets both the Contacts group and the Invisible design permission
            ' type, while its caption label gets only the group. Any new field should follow the
            ' same pairing to behave like the existing ones.
            EmailAddressTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            ' Each caption label is a separate property named after its control plus "_Label". The
            ' host form has to place the two together; nothing here links them.
            EmailAddressTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Email Address:"
            }
            EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            FirstNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "FirstNameTextBox",
                .MaxLength = 50,
                .Height = 23}
            FirstNameTextBox.ControlPermissions.SecurityGroup = "Contacts"
            FirstNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            FirstNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "First Name:"
            }
            FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            HomePhoneTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "HomePhoneTextBox",
                .MaxLength = 50,
                .Height = 23}
            HomePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
            HomePhoneTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            HomePhoneTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Home Phone:"
            }
            HomePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            ' The three check boxes (Active, Key Contact, PO Contact) follow the text-box pattern
            ' but have no MaxLength. Their labels end in "?:" to read as yes/no questions.
            IsActiveCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
                .Name = "IsActiveCheckBox",
                .Height = 23
            }
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Contacts"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            IsActiveCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Active?:"
            }
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            IsKeyContactCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
                .Name = "IsKeyContactCheckBox",
                .Height = 23
            }
            IsKeyContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
            IsKeyContactCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            IsKeyContactCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Key Contact?:"
            }
            IsKeyContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            IsPOContactCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
                .Name = "IsPOContactCheckBox",
                .Height = 23
            }
            IsPOContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
            IsPOContactCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            IsPOContactCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "PO Contact?:"
            }
            IsPOContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            ' Last name is the only control built with IsRequired set to True. Any other field
            ' made mandatory needs the same flag here.
            LastNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "LastNameTextBox",
                .IsRequired = True,
                .MaxLength = 50,
                .Height = 23
            }
            LastNameTextBox.ControlPermissions.SecurityGroup = "Contacts"
            LastNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            ' The trailing asterisk in the caption marks the required field visually. It is plain
            ' caption text, so it must be added or removed by hand alongside IsRequired.
            LastNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Last Name: *"
            }
            LastNameTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            MobilePhoneTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "MobilePhoneTextBox",
                .MaxLength = 50,
                .Height = 23}
            MobilePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
            MobilePhoneTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            MobilePhoneTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Mobile:"
            }
            MobilePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            ' Notes is the only multi-line input and has by far the largest MaxLength. Its height
            ' is still set to 23 like the single-line boxes.
            NotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True,
                .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Contacts"
            NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            OfficePhoneTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "OfficePhoneTextBox",
                .MaxLength = 50,
                .Height = 23}
            OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
            OfficePhoneTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            OfficePhoneTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Office Phone:"
            }
            OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            PositionTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "PositionTextBox",
                .MaxLength = 50,
                .Height = 23}
            PositionTextBox.ControlPermissions.SecurityGroup = "Contacts"
            PositionTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            PositionTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Position:"
            }
            PositionTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

            ' The title combo box is created with no items. Whatever list it should offer has to
            ' be filled by other code before the screen is usable.
            TitleIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
                .Name = "TitleIDComboBox",
                .Height = 23
            }
            TitleIDComboBox.ControlPermissions.SecurityGroup = "Contacts"
            TitleIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Invisible

            TitleIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
                .Caption = "Title:"
            }
            TitleIDComboBox_Label.ControlPermissions.SecurityGroup = "Contacts"
        End Sub

        ''' <summary>
        ''' These three properties implement IFields, so code holding only the interface can still
        ''' reach the header labels.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Never assigned in this class, so it reads as Nothing unless a caller sets it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' The only context property with a non-Nothing default, 365. Being nullable, it can still
        ''' be cleared to Nothing by a caller.
        ''' </summary>
        Public Property AppScreenID As Integer? = 365
        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' These IDs start as Nothing, so an unset value cannot be mistaken for 0. A ContactID of
        ''' Nothing is distinguishable from any real key.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ContactID As Integer? = Nothing
        ''' <summary>
        ''' Unlike the check boxes above, these two nullable flags have no control on this screen.
        ''' They start as Nothing rather than False, so "not set" stays separate from a deliberate
        ''' False.
        ''' </summary>
        Public Property IsInvoiceContact As Boolean? = Nothing
        Public Property IsStatementContact As Boolean? = Nothing
        Public Property SupplierID As Integer? = Nothing

        ''' <summary>
        ''' The field controls are auto-properties with public setters. A consumer may replace any
        ''' of them after construction, and the replacement will not carry the permissions and
        ''' limits set in the constructor.
        ''' </summary>
        Public Property EmailAddressTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property EmailAddressTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property FirstNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FirstNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property HomePhoneTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property HomePhoneTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsActiveCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsKeyContactCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsKeyContactCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsPOContactCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsPOContactCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property LastNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property LastNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property MobilePhoneTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MobilePhoneTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property OfficePhoneTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OfficePhoneTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PositionTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property PositionTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property TitleIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TitleIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    End Class

End Namespace
