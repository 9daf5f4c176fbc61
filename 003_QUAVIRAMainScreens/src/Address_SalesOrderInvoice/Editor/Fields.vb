' Builds and holds the controls for an invoice-address editor tied to a sales order: header
' labels, Close/Save/Delete/Map buttons, and a caption label plus an input control for each
' address field. All setup happens in the constructor, which creates each control with its length
' limit, height and permission settings. After construction every control property is filled,
' except the user-info header label, which the constructor leaves unset. Everything is exposed as
' public auto-properties, and the three header labels satisfy IFields. Address, sales order and
' postcode URL values are also carried here; they start as Nothing and this class never sets them.
Namespace Address_SalesOrderInvoice.Editor
	Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

		''' <summary>
		''' Configuration passed in at construction; ReadOnly means it is assigned once here and
		''' cannot be replaced afterwards.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Creates each control in a fixed pattern: make it with its name and limits, set its
		''' height, then assign the "Addresses" security group and, for input controls, a View
		''' design permission type. Each input is followed by its caption label. The properties are
		''' plain auto-properties, so code that swaps in a new control after construction must
		''' reapply these settings itself.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			' Title label uses white text, a font from StyleHelper.GetFont called with size 14,
			' and the fixed caption "Invoice Address".
			HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
			 .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
			 .ForeColor = Color.White,
			 .Caption = "Invoice Address"
			}

			' Subtitle gets only a size-12 font and yellow colour here; no caption is set, so its
			' text must come from elsewhere.
			HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
			 .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
			 .ForeColor = Color.Yellow
			}

			' Close is the only main button given a Name and the only one with no security group.
			' It is also not flagged IsDataAction, unlike Save and Delete.
			MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close"}
			MainCancelButton.Height = 29
			MainCancelButton.DefaultTabStop = False

			' Save and Delete share the same setup: IsDataAction True, height 29, DefaultTabStop
			' False and the "Addresses" security group. Keep the two aligned when changing either.
			MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
			MainSaveButton.Height = 29
			MainSaveButton.DefaultTabStop = False
			MainSaveButton.ControlPermissions.SecurityGroup = "Addresses"

			MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete"}
			MainDeleteButton.Height = 29
			MainDeleteButton.DefaultTabStop = False
			MainDeleteButton.ControlPermissions.SecurityGroup = "Addresses"

			' Map button takes the 23 height of the input controls rather than the 29 of the main
			' buttons, and is explicitly set not to be a data action.
			Main_ExtPostcodeMapButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "M&ap", .Name = "ExtPostcodeMap", .IsDataAction = False}
			Main_ExtPostcodeMapButton.Height = 23
			Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Addresses"

			Address1TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address1TextBox", .MaxLength = 100, .IsRequired = True}
			Address1TextBox.Height = 23
			Address1TextBox.ControlPermissions.SecurityGroup = "Addresses"
			' Input controls get DesignPermissionType View on top of the security group; their
			' labels get only the security group.
			Address1TextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			Address1TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Address Line 1: *"
			}
			Address1TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			Address2TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address2TextBox", .MaxLength = 100}
			Address2TextBox.Height = 23
			Address2TextBox.ControlPermissions.SecurityGroup = "Addresses"
			Address2TextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			Address2TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Address Line 2:"
			}
			Address2TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			Address3TextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "Address3TextBox", .MaxLength = 100}
			Address3TextBox.Height = 23
			Address3TextBox.ControlPermissions.SecurityGroup = "Addresses"
			Address3TextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			Address3TextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Address Line 3:"
			}
			Address3TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			' Country, county and town are each capped at 50 characters, half the limit of the
			' address lines.
			CountryTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CountryTextBox", .MaxLength = 50}
			CountryTextBox.Height = 23
			CountryTextBox.ControlPermissions.SecurityGroup = "Addresses"
			CountryTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			CountryTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Country:"
			}
			CountryTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			CountyTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "CountyTextBox", .MaxLength = 50}
			CountyTextBox.Height = 23
			CountyTextBox.ControlPermissions.SecurityGroup = "Addresses"
			CountyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			CountyTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "County / State:"
			}
			CountyTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			' Check boxes get the same height, security group and permission type as the text
			' boxes, but have no length limit or required flag.
			IsMainDeliveryAddressCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsMainDeliveryAddressCheckBox"}
			IsMainDeliveryAddressCheckBox.Height = 23
			IsMainDeliveryAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
			IsMainDeliveryAddressCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			IsMainDeliveryAddressCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Main Delivery Address?:"
			}
			IsMainDeliveryAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			IsMainInvoiceAddressCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsMainInvoiceAddressCheckBox"}
			IsMainInvoiceAddressCheckBox.Height = 23
			IsMainInvoiceAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
			IsMainInvoiceAddressCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			IsMainInvoiceAddressCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Main Invoice Address?:"
			}
			IsMainInvoiceAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			' Postcode has the tightest limit of any field, 10 characters, and is one of the three
			' required fields.
			PostcodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "PostcodeTextBox", .MaxLength = 10, .IsRequired = True}
			PostcodeTextBox.Height = 23
			PostcodeTextBox.ControlPermissions.SecurityGroup = "Addresses"
			PostcodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			PostcodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Postcode: *"
			}
			PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			TownTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "TownTextBox", .MaxLength = 50, .IsRequired = True}
			TownTextBox.Height = 23
			TownTextBox.ControlPermissions.SecurityGroup = "Addresses"
			TownTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			TownTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Town / City: *"
			}
			TownTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

			' Update-client-address check box follows the same setup as the two main-address check
			' boxes above.
			IsClientAddressUpdateCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsClientAddressUpdateCheckBox"}
			IsClientAddressUpdateCheckBox.Height = 23
			IsClientAddressUpdateCheckBox.ControlPermissions.SecurityGroup = "Addresses"
			IsClientAddressUpdateCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
			IsClientAddressUpdateCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
			 .Caption = "Update Client Address?:"
			}
			IsClientAddressUpdateCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"
		End Sub

#Region "Standard_Enhancements: Fields"

#Region "Field: HeaderPanelTitleLabel"
		''' <summary>
		''' Bound to IFields.HeaderPanelTitleLabel through its Implements clause, so the property
		''' can be renamed as long as that clause stays.
		''' </summary>
		Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
#End Region

#Region "Field: HeaderPanelSubTitleLabel"
		Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
#End Region

#Region "Field: HeaderPanelUserInfoLabel"
		''' <summary>
		''' The constructor never assigns this one, so it stays Nothing until something outside sets
		''' it, unlike the other two header labels.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Field: AppScreenID"
		''' <summary>
		''' Nullable screen identifier that each new instance starts at 5524. The public setter lets
		''' callers change it or clear it to Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = CType(5524, Global.System.Nullable(Of Global.System.Int32))
#End Region

#Region "Field: MainSaveButton"
		''' <summary>
		''' The four button properties are not mapped to IFields in this class; they are filled only
		''' by the constructor.
		''' </summary>
		Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

#Region "Field: MainCancelButton"
		Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

#Region "Field: MainDeleteButton"
		Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

#Region "Field: Main_ExtPostcodeMapButton"
		Public Property Main_ExtPostcodeMapButton As CloudStreet.WinForms.Controls.Buttons.Button
#End Region

#End Region

#Region "ExtendedProperties"

		''' <summary>
		''' AddressID, PostcodeUrl and SalesOrderID start as Nothing and are not assigned in this
		''' class, so code that reads them must handle the unset case.
		''' </summary>
		Public Property AddressID As Integer? = Nothing

		Public Property PostcodeUrl As String = Nothing

		Public Property SalesOrderID As Integer? = Nothing

#End Region

#Region "ScreenFields"

#Region "Field: Address1TextBox_Label"
		''' <summary>
		''' Each screen field is a label/control pair named X_Label and X, and the constructor
		''' creates and configures both parts of every pair.
		''' </summary>
		Public Property Address1TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: Address1TextBox"
		Public Property Address1TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: Address2TextBox_Label"
		Public Property Address2TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: Address2TextBox"
		Public Property Address2TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: Address3TextBox_Label"
		Public Property Address3TextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: Address3TextBox"
		Public Property Address3TextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: CountryTextBox_Label"
		Public Property CountryTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: CountryTextBox"
		Public Property CountryTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: CountyTextBox_Label"
		Public Property CountyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: CountyTextBox"
		Public Property CountyTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: IsMainDeliveryAddressCheckBox_Label"
		Public Property IsMainDeliveryAddressCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: IsMainDeliveryAddressCheckBox"
		Public Property IsMainDeliveryAddressCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
#End Region

#Region "Field: IsMainInvoiceAddressCheckBox_Label"
		Public Property IsMainInvoiceAddressCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: IsMainInvoiceAddressCheckBox"
		Public Property IsMainInvoiceAddressCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
#End Region

#Region "Field: PostcodeTextBox_Label"
		Public Property PostcodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: PostcodeTextBox"
		Public Property PostcodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: TownTextBox_Label"
		Public Property TownTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: TownTextBox"
		Public Property TownTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "Field: IsClientAddressUpdateCheckBox_Label"
		Public Property IsClientAddressUpdateCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region "Field: IsClientAddressUpdateCheckBox"
		Public Property IsClientAddressUpdateCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
#End Region

#End Region

	End Class
End Namespace
