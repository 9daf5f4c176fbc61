' Builds all the controls for a contact editing screen in one pass at construction. It creates the
' header labels, the Save, Close and Delete buttons, and a pairing of input control and caption
' label for each contact attribute. Every input and caption label created here is put in the
' "Contacts" security group, and every input also gets design permission type I. The client,
' contact, supplier and purchase-order identifiers start as Nothing and are never set inside this
' class, so whatever hosts these fields must assign them. Nothing here lays out, binds or fills
' the controls; the class only creates and configures them.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.CheckedComboBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateControls
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Controls.RadioButtons
Imports CloudStreet.WinForms.Controls.RichTextBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace Contact.Editor
''' <summary>
''' Implements IFields through only the three header label properties; the buttons, identifiers and
''' field controls are extra public members that callers reach through this concrete type rather
''' than the interface.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once by the constructor and read-only afterwards, so an instance keeps the configuration
    ''' it was created with.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The constructor fills the title and subtitle labels but not HeaderPanelUserInfoLabel, which
    ''' stays Nothing until a caller assigns it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Starts at 140 for every new instance. Because it is nullable, a caller can still clear it or
    ''' replace it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 140
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button


    ''' <summary>
    ''' These context values are plain settable properties with no checks. A Nothing value is kept
    ''' as given, and nothing in this class reads them.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ContactID As Integer? = Nothing
    Public Property IsPOContact As Boolean? = Nothing
    Public Property SupplierID As Integer? = Nothing
    Public Property ClientName As String = Nothing
    ''' <summary>
    ''' Each attribute is a pair: the input control and a matching caption Label whose property name
    ''' adds "_Label". Adding a new field means creating both members and giving both the "Contacts"
    ''' security group in the constructor.
    ''' </summary>
    Public Property EmailAddressTextBox_Label As Label
    Public Property EmailAddressTextBox As NonMaskedTextBox
    Public Property FirstNameTextBox_Label As Label
    Public Property FirstNameTextBox As NonMaskedTextBox
    Public Property HomePhoneTextBox_Label As Label
    Public Property HomePhoneTextBox As NonMaskedTextBox
    Public Property IsActiveCheckBox_Label As Label
    Public Property IsActiveCheckBox As CheckBox
    Public Property LastNameTextBox_Label As Label
    Public Property LastNameTextBox As NonMaskedTextBox
    Public Property MobilePhoneTextBox_Label As Label
    Public Property MobilePhoneTextBox As NonMaskedTextBox
    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox
    Public Property OfficePhoneTextBox_Label As Label
    Public Property OfficePhoneTextBox As NonMaskedTextBox
    Public Property PositionTextBox_Label As Label
    Public Property PositionTextBox As NonMaskedTextBox
    Public Property TitleIDComboBox_Label As Label
    Public Property TitleIDComboBox As ComboBox
    Public Property IsInvoiceContactCheckBox_Label As Label
    Public Property IsInvoiceContactCheckBox As CheckBox
    Public Property IsKeyContactCheckBox_Label As Label
    Public Property IsKeyContactCheckBox As CheckBox
    Public Property IsStatementContactCheckBox_Label As Label
    Public Property IsStatementContactCheckBox As CheckBox


    ''' <summary>
    ''' Must finish before any control property is used, because the controls are only created here.
    ''' Before that point, every control property is Nothing.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration


        ' The title has a fixed "Contact" caption in white at size 14. The subtitle is yellow at
        ' size 12 with no caption set here, so it stays blank until a caller sets one.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White _
            , .Caption = "Contact"}
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Unlike Save and Delete, Close has no security group and is not marked as a data action,
        ' so the "Contacts" permissions set on the other buttons are not applied to it.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29 _
            , .DefaultTabStop = False}


        ' Save and Delete are both marked IsDataAction and placed in the "Contacts" group. Neither
        ' gets a DesignPermissionType, which is set only on input controls.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29 _
            , .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Contacts"


        MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29 _
            , .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Contacts"

        ' Email allows 100 characters, twice the 50 used by the names, phones and position.
        EmailAddressTextBox = New NonMaskedTextBox With {.Name = "EmailAddressTextBox", .MaxLength = 100 _
            , .Height = 23}
        EmailAddressTextBox.ControlPermissions.SecurityGroup = "Contacts"
        ' Inputs receive both a security group and design permission type I. Their caption labels
        ' below receive only the security group.
        EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        EmailAddressTextBox_Label = New Label With {.Caption = "Email Address:"}
        EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        FirstNameTextBox = New NonMaskedTextBox With {.Name = "FirstNameTextBox", .MaxLength = 50, .Height = 23}
        FirstNameTextBox.ControlPermissions.SecurityGroup = "Contacts"
        FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        FirstNameTextBox_Label = New Label With {.Caption = "First Name:"}
        FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        HomePhoneTextBox = New NonMaskedTextBox With {.Name = "HomePhoneTextBox", .MaxLength = 50, .Height = 23}
        HomePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
        HomePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        HomePhoneTextBox_Label = New Label With {.Caption = "Home Phone:"}
        HomePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.I
        IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' LastNameTextBox is the only control created with IsRequired = True. Its caption's
        ' trailing asterisk is the sole visual marker for this, so a field made mandatory later
        ' should get both the flag and the asterisk.
        LastNameTextBox = New NonMaskedTextBox With {.Name = "LastNameTextBox", .IsRequired = True, .MaxLength = 50 _
            , .Height = 23}
        LastNameTextBox.ControlPermissions.SecurityGroup = "Contacts"
        LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        LastNameTextBox_Label = New Label With {.Caption = "Last Name: *"}
        LastNameTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        MobilePhoneTextBox = New NonMaskedTextBox With {.Name = "MobilePhoneTextBox", .MaxLength = 50, .Height = 23}
        MobilePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
        MobilePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        MobilePhoneTextBox_Label = New Label With {.Caption = "Mobile:"}
        MobilePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' Notes is multi-line and accepts up to 250000 characters, yet it is created at the same
        ' height of 23 as the single-line boxes.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True _
            , .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Contacts"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        NotesTextBox_Label = New Label With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        OfficePhoneTextBox = New NonMaskedTextBox With {.Name = "OfficePhoneTextBox", .MaxLength = 50, .Height = 23}
        OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
        OfficePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        OfficePhoneTextBox_Label = New Label With {.Caption = "Office Phone:"}
        OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        PositionTextBox = New NonMaskedTextBox With {.Name = "PositionTextBox", .MaxLength = 50, .Height = 23}
        PositionTextBox.ControlPermissions.SecurityGroup = "Contacts"
        PositionTextBox.ControlPermissions.DesignPermissionType = PermissionType.I
        PositionTextBox_Label = New Label With {.Caption = "Position:"}
        PositionTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"


        ' The title combo box is created with no items and no data source, so its choices must be
        ' supplied after construction.
        TitleIDComboBox = New ComboBox With {.Name = "TitleIDComboBox", .Height = 23}
        TitleIDComboBox.ControlPermissions.SecurityGroup = "Contacts"
        TitleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.I
        TitleIDComboBox_Label = New Label With {.Caption = "Title:"}
        TitleIDComboBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' The three contact-role check boxes follow the same naming and permission pattern as
        ' IsActiveCheckBox. Each caption ends with "?:".
        IsInvoiceContactCheckBox = New CheckBox With {.Name = "IsInvoiceContactCheckBox", .Height = 23}
        IsInvoiceContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsInvoiceContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.I
        IsInvoiceContactCheckBox_Label = New Label With {.Caption = "Invoice Contact?:"}
        IsInvoiceContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"
        IsKeyContactCheckBox = New CheckBox With {.Name = "IsKeyContactCheckBox", .Height = 23}
        IsKeyContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsKeyContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.I
        IsKeyContactCheckBox_Label = New Label With {.Caption = "Key Contact?:"}
        IsKeyContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"
        IsStatementContactCheckBox = New CheckBox With {.Name = "IsStatementContactCheckBox", .Height = 23}
        IsStatementContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsStatementContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.I
        IsStatementContactCheckBox_Label = New Label With {.Caption = "Statement Contact?:"}
        IsStatementContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

    End Sub

End Class
End Namespace
