' Builds and holds the controls for a delivery-address editor: header labels, Close/Save/Delete
' buttons, a map button, and labelled text boxes and check boxes for the address. The constructor
' creates each control once, setting its caption, height, length limit and required flag. Every
' control except the header labels and the Close button joins the "Addresses" security group.
' Public settable properties expose the controls and a few key values, so other code reads them
' and can replace them after construction.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ListBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace Address_SalesOrderDelivery.Editor
	
	''' <summary>
	''' Only the three header-label properties are bound to IFields; every other property is a plain
	''' public member of this class.
	''' </summary>
	Public Class Fields
		Implements IFields
		
		Private ReadOnly _cfg As Configuration
		
		
		''' <summary>
		''' All controls are created here, so their properties stay Nothing until the constructor
		''' has run; the configuration argument is only stored.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			
			' The title caption is fixed, while the subtitle gets no caption and stays empty until
			' other code sets it.
			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Delivery Address"}
			
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
			
			' Unlike Save and Delete, Close gets no IsDataAction flag and no security group.
			MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			
			' Save and Delete are both flagged as data actions and share the "Addresses" group.
			MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "Addresses"
			
			MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
			MainDeleteButton.ControlPermissions.SecurityGroup = "Addresses"
			
			' The map button is 23 high to match the input rows rather than the 29 of the footer
			' buttons, and it is explicitly not a data action.
			Main_ExtPostcodeMapButton = New Button() With {.Caption = "M&ap", .Name = "ExtPostcodeMap", .Height = 23, .IsDataAction = False}
			Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Addresses"
			
			Address1TextBox = New NonMaskedTextBox() With {.Name = "Address1TextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
			Address1TextBox.ControlPermissions.SecurityGroup = "Addresses"
			Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			Address1TextBox_Label = New Label With {.Caption = "Address Line 1: *"}
			Address1TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			Address2TextBox = New NonMaskedTextBox() With {.Name = "Address2TextBox", .MaxLength = 100, .Height = 23}
			Address2TextBox.ControlPermissions.SecurityGroup = "Addresses"
			Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			Address2TextBox_Label = New Label With {.Caption = "Address Line 2:"}
			Address2TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			Address3TextBox = New NonMaskedTextBox() With {.Name = "Address3TextBox", .MaxLength = 100, .Height = 23}
			Address3TextBox.ControlPermissions.SecurityGroup = "Addresses"
			Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			Address3TextBox_Label = New Label With {.Caption = "Address Line 3:"}
			Address3TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			' Country and County / State are optional and capped at 50 characters, the same limit
			' as Town.
			CountryTextBox = New NonMaskedTextBox() With {.Name = "CountryTextBox", .MaxLength = 50, .Height = 23}
			CountryTextBox.ControlPermissions.SecurityGroup = "Addresses"
			CountryTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			CountryTextBox_Label = New Label With {.Caption = "Country:"}
			CountryTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			CountyTextBox = New NonMaskedTextBox() With {.Name = "CountyTextBox", .MaxLength = 50, .Height = 23}
			CountyTextBox.ControlPermissions.SecurityGroup = "Addresses"
			CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			CountyTextBox_Label = New Label With {.Caption = "County / State:"}
			CountyTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			' Check boxes take no MaxLength or IsRequired; they keep only the name, height and
			' permission settings.
			IsMainDeliveryAddressCheckBox = New CheckBox() With {.Name = "IsMainDeliveryAddressCheckBox", .Height = 23}
			IsMainDeliveryAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
			IsMainDeliveryAddressCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsMainDeliveryAddressCheckBox_Label = New Label With {.Caption = "Main Delivery Address?:"}
			IsMainDeliveryAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			IsMainInvoiceAddressCheckBox = New CheckBox() With {.Name = "IsMainInvoiceAddressCheckBox", .Height = 23}
			IsMainInvoiceAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
			IsMainInvoiceAddressCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsMainInvoiceAddressCheckBox_Label = New Label With {.Caption = "Main Invoice Address?:"}
			IsMainInvoiceAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			' Postcode has the shortest limit, 10 characters, and is required.
			PostcodeTextBox = New NonMaskedTextBox() With {.Name = "PostcodeTextBox", .IsRequired = True, .MaxLength = 10, .Height = 23}
			PostcodeTextBox.ControlPermissions.SecurityGroup = "Addresses"
			PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			PostcodeTextBox_Label = New Label With {.Caption = "Postcode: *"}
			PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			TownTextBox = New NonMaskedTextBox() With {.Name = "TownTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
			TownTextBox.ControlPermissions.SecurityGroup = "Addresses"
			TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			TownTextBox_Label = New Label With {.Caption = "Town / City: *"}
			TownTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
			
			' Created like the other check boxes; this class reads none of their values.
			IsClientAddressUpdateCheckBox = New CheckBox() With {.Name = "IsClientAddressUpdateCheckBox", .Height = 23}
			IsClientAddressUpdateCheckBox.ControlPermissions.SecurityGroup = "Addresses"
			IsClientAddressUpdateCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsClientAddressUpdateCheckBox_Label = New Label With {.Caption = "Update Client Address?:"}
			IsClientAddressUpdateCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"
		End Sub
		

		''' <summary>
		''' HeaderPanelUserInfoLabel is not assigned in the constructor, so it is Nothing until code
		''' outside this class sets it.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Starts at a fixed screen ID; being nullable, it can be cleared or replaced by a caller.
		''' </summary>
		Public Property AppScreenID As Integer? = 5525
		
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button
		Public Property MainDeleteButton As Button
    Public Property Main_ExtPostcodeMapButton As Button
    ''' <summary>
    ''' AddressID, PostcodeUrl and SalesOrderID start as Nothing, and the constructor never sets
    ''' them, so callers must fill them in.
    ''' </summary>
    Public Property AddressID As Integer? = Nothing
    Public Property PostcodeUrl As String = Nothing
    Public Property SalesOrderID As Integer? = Nothing
		''' <summary>
		''' Each input control is paired with a "_Label" property holding its caption; both share
		''' the "Addresses" group.
		''' </summary>
		Public Property Address1TextBox_Label As Label
		Public Property Address1TextBox As NonMaskedTextBox
		Public Property Address2TextBox_Label As Label
		Public Property Address2TextBox As NonMaskedTextBox
		Public Property Address3TextBox_Label As Label
		Public Property Address3TextBox As NonMaskedTextBox
		Public Property CountryTextBox_Label As Label
		Public Property CountryTextBox As NonMaskedTextBox
		Public Property CountyTextBox_Label As Label
		Public Property CountyTextBox As NonMaskedTextBox
		Public Property IsMainDeliveryAddressCheckBox_Label As Label
		Public Property IsMainDeliveryAddressCheckBox As CheckBox
		Public Property IsMainInvoiceAddressCheckBox_Label As Label
		Public Property IsMainInvoiceAddressCheckBox As CheckBox
		Public Property PostcodeTextBox_Label As Label
		Public Property PostcodeTextBox As NonMaskedTextBox
		Public Property TownTextBox_Label As Label
		Public Property TownTextBox As NonMaskedTextBox
		Public Property IsClientAddressUpdateCheckBox_Label As Label
		Public Property IsClientAddressUpdateCheckBox As CheckBox
	End Class
End Namespace
