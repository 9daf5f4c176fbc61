' Builds and exposes the controls of the client address editor, along with the values a caller can
' set before the screen opens. The constructor creates the header labels, the main action buttons
' and a control-plus-label pair for each address field, fixing captions, sizes, length limits and
' required flags. Each field control and its label join the "Addresses" security group, and the
' input controls also get the Set design permission type, so access rules apply field by field.
' Callers reach the controls through public properties after construction, while the screen
' identifier, address and client IDs and the postcode URL are plain settable values.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Calendars
Imports CloudStreet.WinForms.Controls.DropDowns
Imports CloudStreet.WinForms.Controls.RadioButtons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.GridViews
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Controls.Guages

Namespace Address_Client.Editor


  ''' <summary>
  ''' The IFields members implemented here are only the three header labels; the buttons and field
  ''' controls are reached through this class's own properties.
  ''' </summary>
  Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields


    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every control is created here, so each control property below except
    ''' HeaderPanelUserInfoLabel already holds a control once the object exists; the configuration
    ''' is only stored.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)
      _cfg = configuration

      ' The title gets a fixed caption at font size 14, while the yellow size-12 subtitle gets no
      ' caption here and shows nothing until one is assigned.
      Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Address"}
      Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      ' The three main buttons share height 29 and DefaultTabStop False. Close is the only one
      ' given a Name, is not a data action, and is left out of the Addresses security group that
      ' Save and Delete join.
      Me.MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
      Me.MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
      Me.MainSaveButton.ControlPermissions.SecurityGroup = "Addresses"
      Me.MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
      Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Addresses"
      ' The map button uses height 23 to match the field rows rather than the main buttons' 29,
      ' and it is explicitly not a data action, though it still joins the Addresses group.
      Me.Main_ExtPostcodeMapButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "M&ap", .Name = "ExtPostcodeMap", .Height = 23, .IsDataAction = False}
      Me.Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Addresses"


      ' Each field follows the same pattern: the input control and its label both join Addresses,
      ' but only the input control gets PermissionType.Set. The required fields (first address
      ' line, postcode, town) set IsRequired and end their caption with an asterisk, so keep both
      ' in step when changing which fields are mandatory.
      Me.Address1TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "Address1TextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
      Me.Address1TextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.Address1TextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.Address1TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Address Line 1: *"}
      Me.Address1TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      ' The second and third address lines share the first line's 100-character limit but are
      ' optional.
      Me.Address2TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "Address2TextBox", .MaxLength = 100, .Height = 23}
      Me.Address2TextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.Address2TextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.Address2TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Address Line 2:"}
      Me.Address2TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      Me.Address3TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "Address3TextBox", .MaxLength = 100, .Height = 23}
      Me.Address3TextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.Address3TextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.Address3TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Address Line 3:"}
      Me.Address3TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      ' Country and county allow 50 characters, half the address-line limit.
      Me.CountryTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CountryTextBox", .MaxLength = 50, .Height = 23}
      Me.CountryTextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.CountryTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.CountryTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Country:"}
      Me.CountryTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      Me.CountyTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "CountyTextBox", .MaxLength = 50, .Height = 23}
      Me.CountyTextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.CountyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.CountyTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "County / State:"}
      Me.CountyTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      ' The two flag check boxes set no length limit and no required flag, only height and
      ' permissions.
      Me.IsMainDeliveryAddressCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsMainDeliveryAddressCheckBox", .Height = 23}
      Me.IsMainDeliveryAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.IsMainDeliveryAddressCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.IsMainDeliveryAddressCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Main Delivery Address?:"}
      Me.IsMainDeliveryAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      Me.IsMainInvoiceAddressCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsMainInvoiceAddressCheckBox", .Height = 23}
      Me.IsMainInvoiceAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.IsMainInvoiceAddressCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.IsMainInvoiceAddressCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Main Invoice Address?:"}
      Me.IsMainInvoiceAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      ' Postcode is the shortest field, capped at 10 characters, and it is mandatory.
      Me.PostcodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "PostcodeTextBox", .IsRequired = True, .MaxLength = 10, .Height = 23}
      Me.PostcodeTextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.PostcodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.PostcodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Postcode: *"}
      Me.PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

      ' Town is required and shares the 50-character limit of country and county.
      Me.TownTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "TownTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
      Me.TownTextBox.ControlPermissions.SecurityGroup = "Addresses"
      Me.TownTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Set
      Me.TownTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Town / City: *"}
      Me.TownTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
    End Sub

#Region "Screen Spawn Parameters"

    ''' <summary>
    ''' Default screen identifier, used when a caller does not set one; it is nullable like the IDs
    ''' below, so a caller may also clear it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5539

    ''' <summary>
    ''' Both IDs start as Nothing and stay that way until a caller assigns them; nothing in this
    ''' class reads or checks them.
    ''' </summary>
    Public Property AddressID As Integer? = Nothing
    Public Property ClientID As Integer? = Nothing

#End Region

    ''' <summary>
    ''' HeaderPanelUserInfoLabel is not created in the constructor, so it stays Nothing until
    ''' something assigns it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_ExtPostcodeMapButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Starts as Nothing, and nothing in this class sets it.
    ''' </summary>
    Public Property PostcodeUrl As String = Nothing

    ''' <summary>
    ''' Each input control is paired with a label property whose name is the control's property name
    ''' followed by _Label.
    ''' </summary>
    Public Property Address1TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property Address1TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property Address2TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property Address2TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property Address3TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property Address3TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property CountryTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CountryTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property CountyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CountyTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property IsMainDeliveryAddressCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsMainDeliveryAddressCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsMainInvoiceAddressCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsMainInvoiceAddressCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property PostcodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PostcodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property TownTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property TownTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  End Class

End Namespace
