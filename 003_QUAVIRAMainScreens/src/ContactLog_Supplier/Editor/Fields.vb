' Creates and holds the controls for a supplier contact-log editor screen, along with the two
' record IDs the screen works on. The constructor builds each control, usually a field followed by
' its caption label, and sets its caption, height, required flag, length or date limits and
' display format. It places every control it creates except the header labels and the Close button
' in the "Contact Log" security group, and the input fields also get a design permission type.
' Other code reads these properties to lay out and bind the screen, so the controls exist as soon
' as the object is constructed.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Forms

Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.MenuItems
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.RadioButtons
Imports CloudStreet.WinForms.Controls.NumericBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes.EasyLookups
Imports CloudStreet.WinForms.Controls.Grids

Namespace ContactLog_Supplier.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once from the constructor argument and read-only afterwards; nothing else in this
        ''' class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' Screen Base
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Created in the constructor with a font and colour but no caption, so it stays blank
        ''' until other code assigns one.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing until it is assigned from
        ''' outside; code that uses it must allow for that.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Defaults to a fixed screen number and is nullable, so callers can replace or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 3934

        ' Screen Fields
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' Close button, created without a security group and without IsDataAction.
        ''' </summary>
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' Created with IsDataAction and the "Contact Log" security group, the same as Save.
        ''' </summary>
        Public Property MainDeleteButton As Button
        ''' <summary>
        ''' Captioned "N&amp;ow" at field height 23 rather than the 29 of the main buttons, which
        ''' suggests it sits beside the completion fields; it is in the same security group as Save
        ''' and Delete.
        ''' </summary>
        Public Property Main_CompleteContactLogButton As Button

        ''' <summary>
        ''' Both IDs start as Nothing and the constructor never sets them, so code that reads them
        ''' must handle the empty case until they are assigned.
        ''' </summary>
        Public Property ContactLogID As Integer? = Nothing
        Public Property SupplierID As Integer? = Nothing

        Public Property ActionByUIDComboBox_Label As Label
        Public Property ActionByUIDComboBox As ComboBox
        Public Property ActionDateDatePicker_Label As Label
        Public Property ActionDateDatePicker As DatePicker
        Public Property ActionPriorityIDComboBox_Label As Label
        Public Property ActionPriorityIDComboBox As ComboBox
        Public Property AddedByUIDComboBox_Label As Label
        Public Property AddedByUIDComboBox As ComboBox
        Public Property AddedDateTimeDateTimePicker_Label As Label
        Public Property AddedDateTimeDateTimePicker As DateTimePicker
        Public Property CompletedByUIDComboBox_Label As Label
        Public Property CompletedByUIDComboBox As ComboBox
        Public Property CompletedDateTimeDateTimePicker_Label As Label
        Public Property CompletedDateTimeDateTimePicker As DateTimePicker
        Public Property ContactNameTextBox_Label As Label
        Public Property ContactNameTextBox As NonMaskedTextBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property SubjectTextBox_Label As Label
        Public Property SubjectTextBox As NonMaskedTextBox
        Public Property SupplierNameTextBox_Label As Label
        Public Property SupplierNameTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Builds each control and its label in turn; the order of construction has no effect
        ''' beyond which object is created first, because every property is set on its own instance.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' Kept only for later use; no control set-up here depends on it.
            _cfg = configuration

            ' LABELS
            ' Screen Base
            HeaderPanelTitleLabel = New Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Log"
            }
            ' Smaller than the 14-point title and coloured yellow against the white title.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Unlike Save and Delete, this button gets no IsDataAction flag and no
            ' ControlPermissions security group.
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' The Save, Delete and Close buttons all set DefaultTabStop to False and share a
            ' height of 29.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Places Save in the same security group as the fields, so its permissions are
            ' governed by the same group.
            MainSaveButton.ControlPermissions.SecurityGroup = "Contact Log"

            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Delete shares the security group and IsDataAction flag with Save.
            MainDeleteButton.ControlPermissions.SecurityGroup = "Contact Log"

            ' Screen Fields
            ' BUTTONS
            Main_CompleteContactLogButton = New Button With {
                .Caption = "N&ow",
                .Name = "CompleteContactLog",
                .Height = 23,
                .IsDataAction = True
            }
            ' This button does not set DefaultTabStop, so it keeps the control's default, unlike
            ' the three main buttons.
            Main_CompleteContactLogButton.ControlPermissions.SecurityGroup = "Contact Log"

            ' COMBOBOXES
            ActionByUIDComboBox = New ComboBox With {
                .Name = "ActionByUIDComboBox",
                .Height = 23
            }
            ActionByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            ' Full is the design permission type for every input field except SupplierNameTextBox,
            ' which uses Changes.
            ActionByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            ActionByUIDComboBox_Label = New Label With {
                .Caption = "Action By:"
            }
            ActionByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' DATEPICKERS
            ActionDateDatePicker = New DatePicker With {
                .Name = "ActionDateDatePicker",
                .MinValue = "01/01/1900",
                .MaxValue = "01/01/2050",
                .FormatString = "dd/MM/yyyy",
                .Height = 23
            }
            ' The range and format above write dates day first, so "01/01/2050" is 1 January 2050,
            ' the latest selectable date; changing FormatString to month first would not
            ' reinterpret these limits here.
            ActionDateDatePicker.ControlPermissions.SecurityGroup = "Contact Log"
            ActionDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            ActionDateDatePicker_Label = New Label With {
                .Caption = "Action Due:"
            }
            ActionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' COMBOBOXES
            ActionPriorityIDComboBox = New ComboBox With {
                .Name = "ActionPriorityIDComboBox",
                .Height = 23
            }
            ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            ' Priority is optional here: IsRequired is not set.
            ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            ActionPriorityIDComboBox_Label = New Label With {
                .Caption = "Priority:"
            }
            ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' COMBOBOXES
            AddedByUIDComboBox = New ComboBox With {
                .Name = "AddedByUIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ' This is the first required field; each field with IsRequired has a label caption
            ' ending in " *", so the flag and the caption must be changed together.
            AddedByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            AddedByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            AddedByUIDComboBox_Label = New Label With {
                .Caption = "Added By: *"
            }
            AddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' DATETIMEPICKERS
            AddedDateTimeDateTimePicker = New DateTimePicker With {
                .Name = "AddedDateTimeDateTimePicker",
                .IsRequired = True,
                .MinValue = "01/01/1900 00:00",
                .MaxValue = "01/01/2050 00:00",
                .FormatString = "dd/MM/yyyy HH:mm",
                .Height = 23
            }
            ' Uses a 24-hour "HH:mm" time with the same day-first date and the same 1900 to 2050
            ' range as the date-only picker, written with a 00:00 time.
            AddedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Contact Log"
            AddedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            AddedDateTimeDateTimePicker_Label = New Label With {
                .Caption = "Contact Date: *"
            }
            ' The caption calls this the contact date, so the AddedDateTime field is what users
            ' see as when the contact took place.
            AddedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' COMBOBOXES
            CompletedByUIDComboBox = New ComboBox With {
                .Name = "CompletedByUIDComboBox",
                .Height = 23
            }
            ' Optional, like the completion date below; together with the "N&ow" button these make
            ' up the completion fields.
            CompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
            CompletedByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            CompletedByUIDComboBox_Label = New Label With {
                .Caption = "Completed By:"
            }
            CompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' DATETIMEPICKERS
            CompletedDateTimeDateTimePicker = New DateTimePicker With {
                .Name = "CompletedDateTimeDateTimePicker",
                .MinValue = "01/01/1900 00:00",
                .MaxValue = "01/01/2050 00:00",
                .FormatString = "dd/MM/yyyy HH:mm",
                .Height = 23
            }
            ' Not required, so a log can be saved with no completion date; the limits and format
            ' match AddedDateTimeDateTimePicker.
            CompletedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Contact Log"
            CompletedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            CompletedDateTimeDateTimePicker_Label = New Label With {
                .Caption = "Completed Date:"
            }
            CompletedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' TEXTBOXES
            ContactNameTextBox = New NonMaskedTextBox With {
                .Name = "ContactNameTextBox",
                .MaxLength = 50,
                .Height = 23
            }
            ' Text is capped at 50 characters, the same as SubjectTextBox.
            ContactNameTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            ContactNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            ContactNameTextBox_Label = New Label With {
                .Caption = "Contact:"
            }
            ContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' TEXTBOXES
            NotesTextBox = New NonMaskedTextBox With {
                .Name = "NotesTextBox",
                .IsRequired = True,
                .MaxLength = 250000,
                .IsMultiLine = True,
                .Height = 23
            }
            ' Required, multi-line, and capped at 250000 characters, far above the 50-character
            ' single-line fields.
            NotesTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            NotesTextBox_Label = New Label With {
                .Caption = "Notes: *"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' TEXTBOXES
            SubjectTextBox = New NonMaskedTextBox With {
                .Name = "SubjectTextBox",
                .IsRequired = True,
                .MaxLength = 50,
                .Height = 23
            }
            ' Required, with a 50-character limit.
            SubjectTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            SubjectTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Full

            ' LABELS
            SubjectTextBox_Label = New Label With {
                .Caption = "Subject: *"
            }
            SubjectTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

            ' TEXTBOXES
            SupplierNameTextBox = New NonMaskedTextBox With {
                .Name = "SupplierNameTextBox",
                .Height = 23
            }
            ' No MaxLength is set here, unlike the other text boxes, so the control's default
            ' limit applies.
            SupplierNameTextBox.ControlPermissions.SecurityGroup = "Contact Log"
            ' This is the only field given Changes instead of Full.
            SupplierNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Changes

            ' LABELS
            SupplierNameTextBox_Label = New Label With {
                .Caption = "Supplier:"
            }
            ' Ends the pattern: every caption label created here gets the "Contact Log" security
            ' group, matching its field.
            SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        End Sub

    End Class
End Namespace
