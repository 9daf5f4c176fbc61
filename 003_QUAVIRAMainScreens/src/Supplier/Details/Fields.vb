' Builds, in one constructor, every control a supplier details screen uses and exposes each one
' through a public property. It creates the header labels, three tabs, the action buttons and the
' labelled input fields. It then creates two read-only grids whose column definitions live in the
' shared properties of two nested structures; each grid receives only its structure's type, so
' those columns are assigned before the grid is created. The tab strip is assembled last from the
' three tabs, and the stored configuration is then used to install key handlers on it. Because the
' column properties are Shared, each new instance replaces the column objects seen through the
' structures by every instance.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security



Imports QUAVIRA.Common.DAL.Silos

Namespace Supplier.Details
    ''' <summary>
    ''' The three header label properties are the only members marked as implementing IFields. The
    ''' other control properties are public but outside that interface, so code holding only an
    ''' IFields reference reaches the header labels and nothing else declared here.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Held only so the constructor can pass it to the tab strip's key handler setup. It is
        ''' ReadOnly and assigned once from the constructor argument, and nothing else here reads
        ''' it. It is not checked for Nothing, so what happens with a missing configuration is
        ''' decided inside UseCustomKeyHandlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates everything in a fixed order: header labels, tabs with their buttons, the
        ''' labelled inputs, then each grid's columns followed by the grid itself, and finally the
        ''' tab strip. The order matters where one object depends on another. The strip needs all
        ''' three tabs, and each grid is given its column structure type only after that structure's
        ''' shared properties are set. The configuration is stored first so it is available for the
        ''' last step.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title text is fixed here, while the subtitle below gets no caption at all, so
            ' any supplier-specific heading must be written into HeaderPanelSubTitleLabel after
            ' construction. All three header labels take their font from StyleHelper.GetFont with
            ' the same two trailing False flags and differ only in size: 14 for the title, 12 for
            ' the subtitle and 8.25 for the user line.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Supplier Details"}

            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user line joins the current user's display name and role with a spaced hyphen,
            ' so a name X and role Y give "X - Y". The text is captured once at construction, so a
            ' later change of user is not reflected unless the caption is reassigned. AutoSize is
            ' off and alignment is TopRight, so the text sits against the right edge of whatever
            ' size the label is given.
            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

            ' Each tab gets a Name for identification and a Caption for display. The Name "Main"
            ' is also the string passed to the TabStrip at the end of the constructor, so the two
            ' must stay identical. All three tabs belong to the "Suppliers" security group.
            MainTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Main", .Caption = "Main Details"}
            MainTab.ControlPermissions.SecurityGroup = "Suppliers"
            ' Both Cancel buttons are named "CancelButton", so code that must tell them apart has
            ' to use the MainCancelButton and ContactCancelButton properties rather than the name.
            ' Neither Cancel button is a data action or is given a security group, unlike the Save
            ' buttons beside them. All four buttons have DefaultTabStop off and a height of 29.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ' Save buttons are data actions with no Name. Their security group is set in a
            ' separate statement because a With initializer can only assign direct members of the
            ' new object, not a member of its ControlPermissions. Every ControlPermissions
            ' assignment in this constructor follows the same two-step pattern for that reason.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, _
                                                             .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            MainSaveButton.ControlPermissions.SecurityGroup = "Suppliers"


            ' The Contacts tab repeats the Main tab's setup: the same security group, its own
            ' Cancel and Save pair with the same captions and heights, and the same split between
            ' an ungrouped Cancel and a Save governed by "Suppliers".
            ContactTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Contact", .Caption = "Contacts"}
            ContactTab.ControlPermissions.SecurityGroup = "Suppliers"
            ContactCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}

            ContactSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, _
                                                             .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            ContactSaveButton.ControlPermissions.SecurityGroup = "Suppliers"

            ' The Contact Log tab gets no Save or Cancel button of its own. The only action
            ' created for it is the Add Log button further down.
            ContactLogTab = New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "ContactLog", .Caption = "Contact Log"}
            ContactLogTab.ControlPermissions.SecurityGroup = "Suppliers"

            ' Delete uses the 29 height of the Save and Cancel buttons, while the three add and
            ' edit buttons below use 23, the same height as the input fields. Like the Save
            ' buttons, it is a data action in the "Suppliers" group.
            DeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Delete Supplier", .Name = "Delete", .Height = 29, .IsDataAction = True}
            DeleteButton.ControlPermissions.SecurityGroup = "Suppliers"

            ' These three buttons are the only controls here whose groups are not "Suppliers":
            ' address editing uses "Addresses", adding contacts uses "Contacts" and adding log
            ' entries uses "Contact Log". The last two group names appear again on the grids'
            ' edit-button columns. Adding and editing contacts therefore share one group, as do
            ' adding and editing log entries, and renaming a group means changing both places.
            Main_EditAddressButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Edit &Address", .Name = "EditAddress", .Height = 23, .IsDataAction = True}
            Main_EditAddressButton.ControlPermissions.SecurityGroup = "Addresses"
            Contact_AddContact_SupplierButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add C&ontact", .Name = "AddContact_Supplier", .Height = 23, .IsDataAction = True}
            Contact_AddContact_SupplierButton.ControlPermissions.SecurityGroup = "Contacts"
            ContactLog_AddContactLog_SupplierButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "A&dd Log", .Name = "AddContactLog_Supplier", .Height = 23, .IsDataAction = True}
            ContactLog_AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Contact Log"


            ' Every supplier input follows one pattern. The control is created with its Name,
            ' MaxLength and Height, placed in the "Suppliers" group and given a
            ' DesignPermissionType. Its caption label is then created in the same group without a
            ' design permission. MaxLength is 15 for the AWRS code, short name and VAT number; 50
            ' for the bank account, bank name, sort code and supplier name; 100 for the bank
            ' address; and 255 for notes.
            AWRSCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "AWRSCodeTextBox", .MaxLength = 15, .Height = 23}
            AWRSCodeTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            ' The fully qualified PermissionType here and the bare PermissionType used elsewhere
            ' name the same enum, reached through the Imports of CloudStreet.WinForms.Security.
            AWRSCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            AWRSCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "AWRS Code:"}
            AWRSCodeTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            BankAccountNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BankAccountNoTextBox", .MaxLength = 50, .Height = 23}
            BankAccountNoTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            BankAccountNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            BankAccountNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Bank Account No:"}
            BankAccountNoTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            BankAddressTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BankAddressTextBox", .MaxLength = 100, .Height = 23}
            BankAddressTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            BankAddressTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            BankAddressTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Bank Address:"}
            BankAddressTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            BankNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BankNameTextBox", .MaxLength = 50, .Height = 23}
            BankNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            BankNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            BankNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Bank Name:"}
            BankNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            BankSortCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BankSortCodeTextBox", .MaxLength = 50, .Height = 23}
            BankSortCodeTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            BankSortCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            BankSortCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Bank Sort Code:"}
            BankSortCodeTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' The client selector is made of three controls: a ">>" button marked as a data
            ' action, a text box, and a label. The chosen client's identifier is held separately
            ' in the ClientID property. Neither the button nor the text box gets a Height, and the
            ' text box has no MaxLength, unlike the other inputs.
            ClientIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Suppliers"

            ClientIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientIDSelector"}
            ClientIDSelector.ControlPermissions.SecurityGroup = "Suppliers"
            ' ReadOnlyEx rather than ReadOnly is used for the client selector, the Sage reference
            ' and all six address fields. These eight are also the only text inputs created
            ' without a MaxLength. Every other text box, every combo box and the checkbox use
            ' plain ReadOnly.
            ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
            ClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Related Client Account:"}
            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' Exactly three inputs are required: currency, supplier name and supplier type. Their
            ' labels, and only theirs, end in " *". The flag and the asterisk are set
            ' independently, so making a field required or optional means updating both the
            ' control and its label caption.
            CurrencyIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "Suppliers"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            CurrencyIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' The active flag is a checkbox rather than a text box, but its permission setup is
            ' the same as that of the text inputs.
            IsActiveCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Suppliers"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            IsActiveCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' Notes is the only multi-line input and allows 255 characters. It is given the same
            ' 23 height as the single-line boxes, so it starts at single-line height.
            NotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 255, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' Both country combo boxes are optional, unlike the currency and supplier type combos,
            ' and neither has an asterisk on its label.
            OperationCountryIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OperationCountryIDComboBox", .Height = 23}
            OperationCountryIDComboBox.ControlPermissions.SecurityGroup = "Suppliers"
            OperationCountryIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            OperationCountryIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Country Of Operation:"}
            OperationCountryIDComboBox_Label.ControlPermissions.SecurityGroup = "Suppliers"


            SageRefTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SageRefTextBox", .Height = 23}
            SageRefTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            SageRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
            SageRefTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Sage Ref:"}
            SageRefTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' Supplier name is both required and limited to 50 characters. The short name below is
            ' optional and limited to 15.
            SupplierNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
            SupplierNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            SupplierNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            SupplierNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier Name: *"}
            SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            SupplierShortNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierShortNameTextBox", .MaxLength = 15, .Height = 23}
            SupplierShortNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            SupplierShortNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            SupplierShortNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Short Name:"}
            SupplierShortNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            SupplierTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "SupplierTypeIDComboBox", .IsRequired = True, .Height = 23}
            SupplierTypeIDComboBox.ControlPermissions.SecurityGroup = "Suppliers"
            SupplierTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            SupplierTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier Type: *"}
            SupplierTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            VATCountryIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "VATCountryIDComboBox", .Height = 23}
            VATCountryIDComboBox.ControlPermissions.SecurityGroup = "Suppliers"
            VATCountryIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            VATCountryIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Country For VAT:"}
            VATCountryIDComboBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            VATNoTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "VATNoTextBox", .MaxLength = 15, .Height = 23}
            VATNoTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            VATNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            VATNoTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "VAT No:"}
            VATNoTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' The address area has one caption, "Main Address:", for three lines; Address2TextBox
            ' and Address3TextBox have no label properties. Country, postcode and town each have
            ' their own label. The address lines sit alongside the MainAddressID property but are
            ' not linked to it anywhere in this class.
            Address1TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address1TextBox", .Height = 23}
            Address1TextBox.ControlPermissions.SecurityGroup = "Suppliers"
            Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx

            Address1TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Main Address:"}
            Address1TextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            Address2TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address2TextBox", .Height = 23}
            Address2TextBox.ControlPermissions.SecurityGroup = "Suppliers"
            Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx

            Address3TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address3TextBox", .Height = 23}
            Address3TextBox.ControlPermissions.SecurityGroup = "Suppliers"
            Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx


            CountryTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CountryTextBox", .Height = 23}
            CountryTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            CountryTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
            CountryTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Country:"}
            CountryTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            PostcodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PostcodeTextBox", .Height = 23}
            PostcodeTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
            PostcodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Postcode:"}
            PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            TownTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "TownTextBox", .Height = 23}
            TownTextBox.ControlPermissions.SecurityGroup = "Suppliers"
            TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyEx
            TownTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Town:"}
            TownTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

            ' Each column is a GridColumn built from 25 positional arguments, starting with the
            ' field name and the column type. The third argument holds text only for the visible
            ' columns, such as "Contact" or "Email Address", and is Nothing for every hidden one.
            ' The first six columns of each grid are named by literal COLUMN_ strings rather than
            ' data-layer constants. All six are hidden text columns, declared the same way in the
            ' contact log grid.
            ContactGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORBUTTON is the only one of the six bookkeeping columns with a fourth
            ' argument (21) and a left pin, even though it is hidden like the others.
            ContactGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The data columns take their names from QUAVIRA.Common.DAL.Silos.Contact.Fields, so
            ' they follow whatever names that data layer defines. All thirteen columns from
            ' ClientID to TitleID are hidden. The same CONTACTID constant that names the ContactID
            ' column is also the key passed to the grid constructor.
            ContactGrid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.ContactID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.FirstName = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.FIRSTNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.HomePhone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.HOMEPHONE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsActive, IsInvoiceContact and IsStatementContact are checkbox columns, and the ID
            ' columns are number columns. Making any of them visible means replacing
            ' PermissionType.Hidden and supplying display text in the third argument, as the
            ' visible columns below do.
            ContactGrid_Columns.IsActive = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.IsInvoiceContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISINVOICECONTACT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.IsStatementContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISSTATEMENTCONTACT, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.LastName = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.LASTNAME, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.MobilePhone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.MOBILEPHONE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.Notes = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.NOTES, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.OfficePhone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.OFFICEPHONE, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.SupplierID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.SUPPLIERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.TitleID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.TITLEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Four visible text columns follow, all ReadOnlyEx and in the "Suppliers" group in the
            ' fourteenth argument. Their eleventh argument is 101, 50, 50 and 100 respectively,
            ' where every hidden column passes Nothing.
            ContactGrid_Columns.ContactShortName = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME, ColumnType.Text, "Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 101, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.Position = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.POSITION, ColumnType.Text, "Position", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.Phone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.PHONE, ColumnType.Text, "Phone", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.EmailAddress = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 100, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The PO and key contact flags are checkbox columns whose captions break over two
            ' lines by joining vbCrLf between the words, giving "PO", a line break, then
            ' "Contact?". Both pass 60 as the fourth argument, are centre-aligned and use plain
            ' ReadOnly rather than ReadOnlyEx.
            ContactGrid_Columns.IsPOContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISPOCONTACT, ColumnType.CheckBox, "PO" & vbCrLf & "Contact?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactGrid_Columns.IsKeyContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, ColumnType.CheckBox, "Key" & vbCrLf & "Contact?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The edit button column is named by a literal string, pinned to the right and shows
            ' ">>", the same text as the client selector button. It is the only contact column
            ' with True as its seventh argument. Its group, "Contacts", matches the Add Contact
            ' button rather than the grid's own "Suppliers" group.
            ContactGrid_Columns.EditContact_SupplierButton = New GridColumn("CONTACTGRID_EDITCONTACT_SUPPLIERBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Contacts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid receives its column structure as a Type rather than as column objects, so
            ' all ContactGrid_Columns properties are assigned above, before this call. If the grid
            ' reads those properties when it is built, a column assigned after this line would be
            ' missed. Apart from name, type and key, this call differs from the contact log grid's
            ' only in its seventh and ninth arguments.
            ContactGrid = New CloudStreet.WinForms.Controls.Grids.Grid("ContactGrid", GetType(ContactGrid_Columns), QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTID, PermissionType.ReadOnly, False, False, False, False, True, False, "Suppliers", False, Nothing, Nothing, Nothing, False, False)

            ' The contact log grid repeats the six literal bookkeeping columns unchanged. It then
            ' hides the ContactLogID, SupplierID and TrafficLightID columns, whose names come from
            ' QUAVIRA.Common.DAL.Silos.ContactLog.Fields.
            ContactLogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ContactLogID = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.SupplierID = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.SUPPLIERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.TrafficLightID = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both timestamp columns, added and completed, pass the .NET custom format "ddd dd MMM
            ' yyyy" as both the twenty-third and twenty-fourth arguments. The format gives an
            ' abbreviated day name, a two-digit day, an abbreviated month name and a four-digit
            ' year. Both columns are centred and pass 140 as the fourth argument, and their column
            ' type is Text.
            ContactLogGrid_Columns.AddedDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ADDEDDATETIME, ColumnType.Text, "Contact Date", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            ContactLogGrid_Columns.AddedByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Contact By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.Subject = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.SUBJECT, ColumnType.Text, "Subject", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ContactName = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTNAME, ColumnType.Text, "Contact", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ShortNotes = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.SHORTNOTES, ColumnType.Text, "Notes", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 103, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Action Due uses "dd MMM yyyy", which drops the day name, and passes 90 as its fourth
            ' argument instead of the timestamps' 140.
            ContactLogGrid_Columns.ActionDate = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONDATE, ColumnType.Text, "Action Due", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ContactLogGrid_Columns.ActionByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONBYUSERINITIALS, ColumnType.Text, "Action By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Priority is the only numeric visible column. It is right-aligned and formatted with
            ' "n0", which rounds to no decimals and adds group separators, so in an en-US culture
            ' 1234.6 shows as "1,235".
            ContactLogGrid_Columns.PrioritySortOrder = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.PRIORITYSORTORDER, ColumnType.Number, "Priority", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ContactLogGrid_Columns.CompletedDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME, ColumnType.Text, "Completed Date", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            ContactLogGrid_Columns.CompletedByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.COMPLETEDBYUSERINITIALS, ColumnType.Text, "Completed By", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ContactLogGrid_Columns.ContactLogStatusName = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGSTATUSNAME, ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnlyEx, False, False, False, False, 15, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' As in the contact grid, the edit button column is pinned right with True as its
            ' seventh argument. Its security group is "Contact Log", matching the Add Log button.
            ContactLogGrid_Columns.EditContactLog_SupplierButton = New GridColumn("CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, True, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Built the same way as the contact grid and keyed by CONTACTLOGID, the same constant
            ' that names the hidden ContactLogID column. It is created after every
            ' ContactLogGrid_Columns property has been set.
            ContactLogGrid = New CloudStreet.WinForms.Controls.Grids.Grid("ContactLogGrid", GetType(ContactLogGrid_Columns), QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, PermissionType.ReadOnly, False, False, True, False, False, False, "Suppliers", False, Nothing, Nothing, Nothing, False, False)

            ' The list fixes the order of tabs handed to the strip: Main, Contacts, then Contact
            ' Log. The "Main" string must match MainTab's Name. Creating the strip last ensures
            ' all three tabs exist, and the key handler call that follows needs the strip to
            ' exist.
            Tabs = New TabStrip(New List(Of Tab)({MainTab, ContactTab, ContactLogTab}), "Main")

            'Add Enter key handlers that work consistently on both Tabs and Grids into the Tabs
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub


        ''' <summary>
        ''' Both identifiers are nullable and nothing in this class assigns them, so they remain
        ''' Nothing after construction until other code sets them.
        ''' </summary>
        Public Property MainAddressID() As Integer?
        Public Property SupplierID() As Integer?

        ''' <summary>
        ''' Every control property has a public setter, so any control can be swapped after
        ''' construction. A replacement would not carry the security group, permission type, name,
        ''' height or length limit that the constructor set on the original.
        ''' </summary>
        Public Property AWRSCodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property AWRSCodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BankAccountNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property BankAccountNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BankAddressTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property BankAddressTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BankNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property BankNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BankSortCodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property BankSortCodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' ClientID sits beside the selector controls but is a plain nullable integer. Nothing in
        ''' this class links it to the selector text box or button.
        ''' </summary>
        Public Property ClientID() As Integer?
        Public Property CurrencyIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property CurrencyIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsActiveCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OperationCountryIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OperationCountryIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SageRefTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SageRefTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SupplierNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SupplierNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SupplierShortNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SupplierShortNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SupplierTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SupplierTypeIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property VATCountryIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property VATCountryIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property VATNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property VATNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Address1TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property Address1TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Address2TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property Address3TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CountryTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CountryTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property PostcodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PostcodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TownTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property TownTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' A structure with only Shared properties works here as a named set of columns with no
        ''' per-instance state. Every Fields instance therefore sees the same column objects, and
        ''' the most recent constructor run decides which objects they are. Friend limits access to
        ''' this assembly.
        ''' </summary>
        Friend Structure ContactGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ContactID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property FirstName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property HomePhone As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsInvoiceContact As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsStatementContact As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property LastName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property MobilePhone As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property Notes As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OfficePhone As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TitleID As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The declaration order here matches the constructor's assignment order. A new column
            ''' has to be both declared here and assigned in the constructor, since a Shared
            ''' property that is never assigned stays Nothing.
            ''' </summary>
            Public Shared Property ContactShortName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property Position As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property Phone As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EmailAddress As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsPOContact As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsKeyContact As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property EditContact_SupplierButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure
        Public Property ContactGrid As CloudStreet.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' Uses the same shared-property pattern as ContactGrid_Columns, so these columns are also
        ''' replaced on each construction and shared across all instances.
        ''' </summary>
        Friend Structure ContactLogGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ContactLogID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property AddedDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property AddedByUserInitials As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property Subject As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ContactName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ShortNotes As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionDate As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ActionByUserInitials As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PrioritySortOrder As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CompletedDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CompletedByUserInitials As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ContactLogStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The edit button column is declared apart from the data columns, as in the contact
            ''' structure, and is the last column the constructor assigns before building the grid.
            ''' </summary>
            Public Shared Property EditContactLog_SupplierButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure
        Public Property ContactLogGrid As CloudStreet.WinForms.Controls.Grids.Grid


#Region "Windows Form Designer generated code "

        ''' <summary>
        ''' These are the three members that implement IFields. They are created at the start of the
        ''' constructor, before any other control.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' AppScreenID gets its value from a property initializer, which runs during construction
        ''' before the constructor body's statements, so it is set although the constructor never
        ''' mentions it. Its public setter and nullable type let other code change or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 263


        ''' <summary>
        ''' Tabs is assigned last in the constructor, after the three tabs below it are created.
        ''' Assigning a new strip afterwards would bypass the key handler setup the constructor
        ''' applies to the original.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property MainTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ContactTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ContactLogTab As CloudStreet.WinForms.Layout.Tabs.Tab


        ''' <summary>
        ''' The Main and Contacts tabs each get their own Save and Cancel pair; the Contact Log tab
        ''' has none.
        ''' </summary>
        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property ContactSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ContactCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Like the Save buttons, DeleteButton and the three add and edit buttons are data actions.
        ''' Nothing in this class places them on a particular tab.
        ''' </summary>
        Public Property DeleteButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property Main_EditAddressButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Contact_AddContact_SupplierButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ContactLog_AddContactLog_SupplierButton As CloudStreet.WinForms.Controls.Buttons.Button

#End Region

    End Class

End Namespace
