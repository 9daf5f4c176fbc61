' Builds and configures every control of a contact-log editor screen in its constructor: the
' header labels, the Close, Save and Delete buttons, an "N&ow" completion button, and one input
' control plus caption label for each record field. Each control is exposed as a public settable
' property; nothing in this class adds them to a form or reads their values. Almost every control
' is put in the "Contact Log" security group. Input controls get an Edit design permission, except
' the client name, which gets View. Required inputs are flagged with IsRequired, and their labels
' end with an asterisk.
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.ApplicationSettings
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security


Namespace ContactLog_Client.Editor
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Configuration passed to the constructor; ReadOnly, so it can only be assigned there.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Base Screen Properties"
        ''' <summary>
        ''' Nullable screen identifier with a fixed default; it has a public setter, so callers can
        ''' overwrite it after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 3933
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' These three buttons carry no Implements clause, so they are reachable only through
        ''' Fields itself, not through IFields.
        ''' </summary>
        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button
        Public Property MainDeleteButton As Buttons.Button
#End Region

        ''' <summary>
        ''' VB runs the property initializers (AppScreenID, ClientID, ContactLogID) before this
        ''' body, so those defaults are already in place when the controls below are created.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Only the title gets a fixed caption. The subtitle is styled (12-point font, yellow)
            ' but its caption is not set here.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Contact Log"}
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Following the WinForms mnemonic convention, the ampersand marks the access letter: C
            ' for Close here, S and D for Save and Delete, O for "N&ow". The Close button has a
            ' Name but no security group, unlike Save and Delete.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close"}
            ' Main action buttons are 29 high, while the completion button and all inputs below
            ' use 23.
            MainCancelButton.Height = 29
            MainCancelButton.DefaultTabStop = False

            ' Save, Delete and the completion button set IsDataAction; Close does not.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
            MainSaveButton.Height = 29
            MainSaveButton.DefaultTabStop = False

            MainSaveButton.ControlPermissions.SecurityGroup = "Contact Log"
            MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete"}
            MainDeleteButton.Height = 29
            MainDeleteButton.DefaultTabStop = False
            MainDeleteButton.ControlPermissions.SecurityGroup = "Contact Log"

            Main_CompleteContactLogButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "N&ow", .Name = "CompleteContactLog"}
            Main_CompleteContactLogButton.Height = 23
            Main_CompleteContactLogButton.IsDataAction = True
            Main_CompleteContactLogButton.ControlPermissions.SecurityGroup = "Contact Log"

            ' Each field repeats the same pattern. The control's Name matches its property name,
            ' its height is 23, it joins the "Contact Log" group and gets a design permission
            ' type. It is followed by a caption label in the same group; the labels get no
            ' permission type.
            ActionByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ActionByUIDComboBox"}
            ActionByUIDComboBox.Height = 23
            ActionByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            ActionByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ActionByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Action By:"}
            ActionByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' The bounds are parsed by CDate, which depends on culture. Day and month are both 01,
            ' so every culture reads them as 1 January 1900 and 1 January 2050. The display format
            ' puts day before month.
            ActionDateDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ActionDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd/MM/yyyy"}
            ActionDateDatePicker.Height = 23
            ActionDateDatePicker.ControlPermissions.SecurityGroup = "Contact Log"
            ActionDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ActionDateDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Action Due:"}
            ActionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ActionPriorityIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ActionPriorityIDComboBox"}
            ActionPriorityIDComboBox.Height = 23
            ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ActionPriorityIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Priority:"}
            ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' Added By is one of four required inputs, with Contact Date, Notes and Subject. Each
            ' of the four has IsRequired set and an asterisk in its label caption.
            AddedByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "AddedByUIDComboBox"}
            AddedByUIDComboBox.IsRequired = True
            AddedByUIDComboBox.Height = 23
            AddedByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            AddedByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            AddedByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Added By: *"}
            AddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' This picker includes a time, so its bounds are given at 00:00. The upper bound is
            ' therefore midnight at the start of 2050, and the format shows hours in 24-hour form.
            AddedDateTimeDateTimePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker With {.Name = "AddedDateTimeDateTimePicker"}
            AddedDateTimeDateTimePicker.IsRequired = True
            AddedDateTimeDateTimePicker.MinValue = CDate("01/01/1900 00:00")
            AddedDateTimeDateTimePicker.MaxValue = CDate("01/01/2050 00:00")
            AddedDateTimeDateTimePicker.FormatString = "dd/MM/yyyy HH:mm"
            AddedDateTimeDateTimePicker.Height = 23
            AddedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Contact Log"
            AddedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
            AddedDateTimeDateTimePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Contact Date: *"}
            AddedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

            CompletedByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CompletedByUIDComboBox"}
            CompletedByUIDComboBox.Height = 23
            CompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            CompletedByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            CompletedByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Completed By:"}
            CompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' Same bounds and format as the contact date, set inline, but without IsRequired.
            CompletedDateTimeDateTimePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker With {.Name = "CompletedDateTimeDateTimePicker", .MinValue = CDate("01/01/1900 00:00"), .MaxValue = CDate("01/01/2050 00:00"), .FormatString = "dd/MM/yyyy HH:mm"}
            CompletedDateTimeDateTimePicker.Height = 23
            CompletedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Contact Log"
            CompletedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
            CompletedDateTimeDateTimePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Completed Date:"}
            CompletedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' The contact name is limited to 50 characters, the same limit as the subject.
            ContactNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ContactNameTextBox", .MaxLength = 50}
            ContactNameTextBox.Height = 23
            ContactNameTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            ContactNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ContactNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Contact:"}
            ContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' Notes allows up to 250000 characters across multiple lines, yet its starting height
            ' is the same 23 as the single-line boxes.
            NotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox"}
            NotesTextBox.IsRequired = True
            NotesTextBox.MaxLength = 250000
            NotesTextBox.IsMultiLine = True
            NotesTextBox.Height = 23
            NotesTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Notes: *"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' The subject is required and capped at 50 characters.
            SubjectTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SubjectTextBox"}
            SubjectTextBox.IsRequired = True
            SubjectTextBox.MaxLength = 50
            SubjectTextBox.Height = 23
            SubjectTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            SubjectTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            SubjectTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Subject: *"}
            SubjectTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' The client name is the only input given PermissionType.View rather than Edit, and it
            ' sets no MaxLength.
            ClientNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox"}
            ClientNameTextBox.Height = 23
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
            ClientNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client:"}
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"
        End Sub

        ''' <summary>
        ''' Both identifiers start as Nothing. The constructor does not set them, so they remain
        ''' Nothing until other code assigns them.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property ContactLogID As Integer? = Nothing

        ''' <summary>
        ''' Auto-properties backing the controls created in the constructor. They have public
        ''' setters, so a caller can replace a control after construction.
        ''' </summary>
        Public Property ActionByUIDComboBox_Label As Labels.Label
        Public Property ActionByUIDComboBox As ComboBoxes.ComboBox
        Public Property ActionDateDatePicker_Label As Labels.Label
        Public Property ActionDateDatePicker As DateTimePickers.DatePicker
        Public Property ActionPriorityIDComboBox_Label As Labels.Label
        Public Property ActionPriorityIDComboBox As ComboBoxes.ComboBox
        Public Property AddedByUIDComboBox_Label As Labels.Label
        Public Property AddedByUIDComboBox As ComboBoxes.ComboBox
        Public Property AddedDateTimeDateTimePicker_Label As Labels.Label
        Public Property AddedDateTimeDateTimePicker As DateTimePickers.DateTimePicker
        Public Property CompletedByUIDComboBox_Label As Labels.Label
        Public Property CompletedByUIDComboBox As ComboBoxes.ComboBox
        Public Property CompletedDateTimeDateTimePicker_Label As Labels.Label
        Public Property CompletedDateTimeDateTimePicker As DateTimePickers.DateTimePicker
        Public Property ContactNameTextBox_Label As Labels.Label
        Public Property ContactNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property NotesTextBox_Label As Labels.Label
        Public Property NotesTextBox As TextBoxes.NonMaskedTextBox
        Public Property SubjectTextBox_Label As Labels.Label
        Public Property SubjectTextBox As TextBoxes.NonMaskedTextBox
        Public Property ClientNameTextBox_Label As Labels.Label
        Public Property ClientNameTextBox As TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Holds the "N&amp;ow" completion button built in the constructor, at height 23 in the
        ''' "Contact Log" group.
        ''' </summary>
        Public Property Main_CompleteContactLogButton As Buttons.Button
    End Class
End Namespace
