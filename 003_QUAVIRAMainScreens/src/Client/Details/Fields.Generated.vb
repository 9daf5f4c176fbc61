' Builds every control of the client details screen in a single constructor: header labels, five
' tabs, save/cancel and action buttons, labelled input controls, and three grids with their
' columns. Each control first gets its caption, name, height and input limits, then its
' ControlPermissions. There, a SecurityGroup ties it to a permission group and a
' DesignPermissionType marks it Enabled, Disabled or Hidden. Grid columns are kept in three nested
' structures of Shared properties, which the constructor fills before it creates each Grid from
' that structure's type. The tab strip is assembled last from the tabs already created, and it
' receives the stored configuration, so _cfg has to be set before that call.
Option Explicit On
Option Strict On
Option Infer Off

Imports Telerik.WinControls.UI

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common

Namespace Client.Details

Partial Public Class Fields

#Region "Constructors"

	''' <summary>
	''' Apart from the header user caption and the configuration kept in _cfg, every value comes
	''' from literals or shared field-name constants. Each construction also re-creates the Shared
	''' grid column objects, and those are visible to every instance.
	''' </summary>
	Public Sub New(ByVal configuration As Configuration)
		' Assigned first because the last statement passes _cfg to Tabs.UseCustomKeyHandlers. If
		' this assignment moved below that call, the tab strip would receive Nothing. The field is
		' ReadOnly, so this constructor is the only place it can be set.
		Me._cfg = configuration

		' The header labels are built before anything else. The title uses white 14-point text
		' with a fixed caption. The three header labels differ only in size, colour and caption,
		' and all pass False, False to StyleHelper.GetFont.
		Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False),
												   .ForeColor = Color.White, .Caption = "Client Details"}

		' The subtitle gets yellow 12-point text but no Caption. Any text it shows has to be
		' assigned after construction.
		Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False),
													  .ForeColor = Color.Yellow}

		' The caption is joined once from the current user's DisplayName and UserRole, so it is a
		' snapshot taken when the screen is built. A later change to the user is not reflected
		' unless the caption is set again. AutoSize is off, so TopRight alignment places the text
		' inside whatever size the layout gives the label.
		Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
													  .AutoSize = False,
													  .Font = StyleHelper.GetFont(8.25F, False, False),
													  .ForeColor = Color.White,
													  .TextAlignment = ContentAlignment.TopRight}


		' A tab's Name is its key string. "Main" is the same string later handed to the TabStrip
		' beside the tab list. All five tabs are placed in the "Clients" security group.
		Me.MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
		' Permissions on tabs and on controls are set through the same ControlPermissions object,
		' always after the object initializer. This means the control already exists when its
		' group is assigned.
		Me.MainTab.ControlPermissions.SecurityGroup = "Clients"

		' Cancel for the main tab. None of the three cancel buttons sets IsDataAction or a
		' SecurityGroup, while every save button sets both. The &C in the caption follows the
		' WinForms mnemonic convention (Alt+C).
		Me.MainCancelButton = New Button With {.Name = "CancelButton",
											   .Caption = "&Cancel",
											   .Height = 29,
											   .DefaultTabStop = False}

		' Save for the main tab, with IsDataAction True and no Name. It is paired with the cancel
		' button above, and both use height 29 and DefaultTabStop False.
		Me.MainSaveButton = New Button With {.IsDataAction = True,
											 .Caption = "&Save",
											 .Height = 29,
											 .DefaultTabStop = False}
		' The save button's group is set separately from the initializer, so it is the Clients
		' group that governs this button.
		Me.MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

		' The account details tab follows the same shape as the main tab: a tab in the Clients
		' group, then its own cancel and save buttons.
		Me.AccountDetailsTab = New Tab With {.Name = "AccountDetails", .Caption = "Account Details"}
		Me.AccountDetailsTab.ControlPermissions.SecurityGroup = "Clients"

		' A second button named "CancelButton". It has the same Name, caption and settings as the
		' main tab's cancel button, but it is a separate object.
		Me.AccountDetailsCancelButton = New Button With {.Name = "CancelButton",
														 .Caption = "&Cancel",
														 .Height = 29,
														 .DefaultTabStop = False}

		' Save for the account details tab, configured exactly like MainSaveButton.
		Me.AccountDetailsSaveButton = New Button With {.IsDataAction = True,
													   .Caption = "&Save",
													   .Height = 29,
													   .DefaultTabStop = False}
		' Both save buttons use the Clients group, so a user either gets save on both tabs or on
		' neither, as far as this group decides.
		Me.AccountDetailsSaveButton.ControlPermissions.SecurityGroup = "Clients"

		' No save/cancel pair is created for the Addresses or Contact Log tabs. The only buttons
		' built for them are the add buttons below and the edit-button columns in their grids.
		Me.AddressTab = New Tab With {.Name = "Address", .Caption = "Addresses"}
		Me.AddressTab.ControlPermissions.SecurityGroup = "Clients"

		' The Contacts tab does get a save/cancel pair, unlike Addresses and Contact Log. This may
		' matter because ContactGrid is the only grid with editable checkbox columns.
		Me.ContactTab = New Tab With {.Name = "Contact", .Caption = "Contacts"}
		Me.ContactTab.ControlPermissions.SecurityGroup = "Clients"

		' The third button named "CancelButton". It is identical to the other two.
		Me.ContactCancelButton = New Button With {.Name = "CancelButton",
												  .Caption = "&Cancel",
												  .Height = 29,
												  .DefaultTabStop = False}

		' Save for the contact tab, with IsDataAction True, matching the other save buttons.
		Me.ContactSaveButton = New Button With {.IsDataAction = True,
												.Caption = "&Save",
												.Height = 29,
												.DefaultTabStop = False}
		' The contact save button stays in Clients, even though the add-contact button below uses
		' the separate "Contacts" group.
		Me.ContactSaveButton.ControlPermissions.SecurityGroup = "Clients"

		' Contact log tab. Like Addresses, it gets only an add button and a grid edit column, with
		' no save/cancel.
		Me.ContactLogTab = New Tab With {.Name = "ContactLog", .Caption = "Contact Log"}
		Me.ContactLogTab.ControlPermissions.SecurityGroup = "Clients"

		' Add Client Button
		Me.AddClientButton = New Button With {.Caption = "&Add Client",
											  .Name = "AddClient",
											  .Height = 29,
											  .IsDataAction = True}
		' The top-level action buttons use height 29, while the per-tab add buttons below use 23.
		' The Add Client mnemonic is A (from &Add).
		Me.AddClientButton.ControlPermissions.SecurityGroup = "Clients"

		' Delete Client Button
		Me.DeleteButton = New Button With {.Caption = "Delete Client",
										   .Name = "Delete",
										   .Height = 29,
										   .IsDataAction = True}
		' Delete Client has no & in its caption, so it has no keyboard mnemonic, unlike the other
		' action buttons. It is a data action in the Clients group.
		Me.DeleteButton.ControlPermissions.SecurityGroup = "Clients"


		' Sales Analysis Button
		Me.ViewSalesOrderLine_SalesAnalysisButton = New Button With {.Caption = "Sal&es Analysis >>",
																	 .Name = "ViewSalesOrderLine_SalesAnalysis",
																	 .Height = 29,
																	 .IsDataAction = False}
		' The only button in the "Sales" group and the only action button with IsDataAction False.
		' Its access depends on Sales permissions rather than Clients. The mnemonic is E, from
		' Sal&es.
		Me.ViewSalesOrderLine_SalesAnalysisButton.ControlPermissions.SecurityGroup = "Sales"

		' Add Address Button
		Me.Address_AddAddress_ClientButton = New Button With {.Caption = "A&dd Address",
															  .Name = "AddAddress_Client",
															  .Height = 23,
															  .IsDataAction = True}
		' Add Address belongs to "Addresses", the same group as the edit-button column in
		' AddressGrid. Changing one group without the other would split add and edit rights.
		Me.Address_AddAddress_ClientButton.ControlPermissions.SecurityGroup = "Addresses"

		' Add Contact Button
		Me.Contact_AddContactButton = New Button With {.Caption = "Add C&ontact",
													   .Name = "AddContact",
													   .Height = 23,
													   .IsDataAction = True}
		' Add Contact uses "Contacts", which matches ContactGrid's edit column. Its mnemonic is O,
		' from C&ontact, so it does not clash with &Cancel on the same tab.
		Me.Contact_AddContactButton.ControlPermissions.SecurityGroup = "Contacts"

		' Add Contact Log Button
		Me.ContactLog_AddContactLog_ClientButton = New Button With {.Caption = "A&dd Log",
																	.Name = "AddContactLog_Client",
																	.Height = 23,
																	.IsDataAction = True}
		' Add Log uses "Contact Log", which matches ContactLogGrid's edit column. Its A&dd
		' mnemonic is D, the same as Add Address, and the two sit on different tabs.
		Me.ContactLog_AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Contact Log"

		' Is active filter checkbox
		Me.Contact_IsActiveFilterCheckBox = New CheckBox With {.Name = "Contact_IsActiveFilterCheckBox",
															   .IsFilter = True,
															   .Height = 23}
		' The filter checkbox is the only input that gets a design permission but no
		' SecurityGroup, and IsFilter True marks it as a filter rather than a record field.
		Me.Contact_IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' The filter's label also has only a design permission, and it mirrors its checkbox.
		Me.Contact_IsActiveFilterCheckBox_Label = New Label With {.Caption = "Active Only?:"}
		Me.Contact_IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' ClientBalanceTextBox - Control
		Me.ClientBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ClientBalanceTextBox",
																			 .FormatString = "c2",
																			 .Height = 23}
		' From here on, each field is built as a control named after its property, followed by a
		' label called <name>_Label. Both receive the same SecurityGroup, but only the control
		' receives a DesignPermissionType.
		Me.ClientBalanceTextBox.ControlPermissions.SecurityGroup = "Clients"
		' The balance box is Disabled at design level and, unlike the credit amount boxes, has no
		' MinValue or MaxValue. "c2" is the standard .NET currency format with two decimals, so
		' 1234.5 shows as 1,234.50 with the culture's currency symbol in an English culture.
		Me.ClientBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' ClientBalanceTextBox - Label
		Me.ClientBalanceTextBox_Label = New Label With {.Caption = "Account Balance:"}
		' The label carries the group only and no design permission. This pattern repeats for
		' every field label below.
		Me.ClientBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' ClientNameTextBox - Control
		Me.ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox",
														  .IsRequired = True,
														  .MaxLength = 100,
														  .Height = 23}
		' IsRequired True is echoed by the " *" in the label caption below. ClientTypeIDComboBox
		' and DirectDebitScheduleTypeIDComboBox follow the same pairing, so update caption and
		' flag together. MaxLength limits the name to 100 characters.
		Me.ClientNameTextBox.ControlPermissions.SecurityGroup = "Clients"
		' Unlike the balance box, the name is Enabled at design level.
		Me.ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' ClientNameTextBox - Label
		Me.ClientNameTextBox_Label = New Label With {.Caption = "Client Name: *"}
		Me.ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' ClientPriceGroupIDComboBox - Control
		Me.ClientPriceGroupIDComboBox = New ComboBox With {.Name = "ClientPriceGroupIDComboBox",
														   .Height = 23}
		' The price group combo is optional: it has no IsRequired, and its caption has no
		' asterisk.
		Me.ClientPriceGroupIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		Me.ClientPriceGroupIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' ClientPriceGroupIDComboBox - Label
		Me.ClientPriceGroupIDComboBox_Label = New Label With {.Caption = "Exception Price Group:"}
		Me.ClientPriceGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' ClientShortNameTextBox - Control
		Me.ClientShortNameTextBox = New NonMaskedTextBox With {.Name = "ClientShortNameTextBox",
															   .MaxLength = 25,
															   .Height = 23}
		' The short name is capped at 25 characters, the same limit as MainPhoneTextBox.
		Me.ClientShortNameTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.ClientShortNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' ClientShortNameTextBox - Label
		Me.ClientShortNameTextBox_Label = New Label With {.Caption = "Short Name:"}
		Me.ClientShortNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' ClientTypeIDComboBox - Control
		Me.ClientTypeIDComboBox = New ComboBox With {.Name = "ClientTypeIDComboBox",
													 .IsRequired = True,
													 .Height = 23}
		' A required combo. Its label caption "Client Type: *" carries the matching asterisk.
		Me.ClientTypeIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		Me.ClientTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' ClientTypeIDComboBox - Label
		Me.ClientTypeIDComboBox_Label = New Label With {.Caption = "Client Type: *"}
		Me.ClientTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' IsActiveCheckBox - Control
		Me.IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox",
												 .Height = 23}
		' The active flag is Enabled. The web and guest flags that follow are Disabled.
		Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Clients"
		Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' IsActiveCheckBox - Label
		Me.IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
		Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' IsWooCommerceCheckBox - Control
		Me.IsWooCommerceCheckBox = New CheckBox With {.Name = "IsWooCommerceCheckBox",
													  .Height = 23}
		Me.IsWooCommerceCheckBox.ControlPermissions.SecurityGroup = "Clients"
		' Disabled at design level, like the guest flag below. Of the three flag checkboxes after
		' IsActive, only the agency flag is Enabled.
		Me.IsWooCommerceCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' IsWooCommerceCheckBox - Label
		Me.IsWooCommerceCheckBox_Label = New Label With {.Caption = "Web Client?:"}
		Me.IsWooCommerceCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' IsWooCommerceGuestCheckBox - Control
		Me.IsWooCommerceGuestCheckBox = New CheckBox With {.Name = "IsWooCommerceGuestCheckBox",
														   .Height = 23}
		Me.IsWooCommerceGuestCheckBox.ControlPermissions.SecurityGroup = "Clients"
		' Disabled like the web client flag, so both web-related flags share the same design
		' state.
		Me.IsWooCommerceGuestCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' IsWooCommerceGuestCheckBox - Label
		Me.IsWooCommerceGuestCheckBox_Label = New Label With {.Caption = "Ordered as Web Guest?:"}
		Me.IsWooCommerceGuestCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' IsWWAgencyCheckBox - Control
		Me.IsWWAgencyCheckBox = New CheckBox With {.Name = "IsWWAgencyCheckBox",
												   .Height = 23}
		Me.IsWWAgencyCheckBox.ControlPermissions.SecurityGroup = "Clients"
		' Enabled at design level, unlike the two web flags above it.
		Me.IsWWAgencyCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' IsWWAgencyCheckBox - Label
		Me.IsWWAgencyCheckBox_Label = New Label With {.Caption = "QUAVIRA Agencies Client?:"}
		Me.IsWWAgencyCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' KeyContactEmailTextBox - Control
		Me.KeyContactEmailTextBox = New NonMaskedTextBox With {.Name = "KeyContactEmailTextBox",
															   .Height = 23}
		Me.KeyContactEmailTextBox.ControlPermissions.SecurityGroup = "Clients"
		' The three key contact boxes (email, name, phone) are all Disabled and have no MaxLength.
		' They sit alongside the ContactGrid's editable "Key Contact?" column.
		Me.KeyContactEmailTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' KeyContactEmailTextBox - Label
		Me.KeyContactEmailTextBox_Label = New Label With {.Caption = "Key Contact Email:"}
		Me.KeyContactEmailTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' KeyContactNameTextBox - Control
		Me.KeyContactNameTextBox = New NonMaskedTextBox With {.Name = "KeyContactNameTextBox",
															  .Height = 23}
		Me.KeyContactNameTextBox.ControlPermissions.SecurityGroup = "Clients"
		' Disabled, matching the key contact email and phone boxes.
		Me.KeyContactNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' KeyContactNameTextBox - Label
		Me.KeyContactNameTextBox_Label = New Label With {.Caption = "Key Contact:"}
		Me.KeyContactNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' KeyContactPhoneTextBox - Control
		Me.KeyContactPhoneTextBox = New NonMaskedTextBox With {.Name = "KeyContactPhoneTextBox",
															   .Height = 23}
		Me.KeyContactPhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
		' Disabled, completing the disabled key contact trio.
		Me.KeyContactPhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' KeyContactPhoneTextBox - Label
		Me.KeyContactPhoneTextBox_Label = New Label With {.Caption = "Key Contact Phone:"}
		Me.KeyContactPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' MainPhoneTextBox - Control
		Me.MainPhoneTextBox = New NonMaskedTextBox With {.Name = "MainPhoneTextBox",
														 .MaxLength = 25,
														 .Height = 23}
		Me.MainPhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
		' Unlike the key contact phone box, the main phone is Enabled and limited to 25
		' characters.
		Me.MainPhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' MainPhoneTextBox - Label
		Me.MainPhoneTextBox_Label = New Label With {.Caption = "Main Phone:"}
		Me.MainPhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' AccountManagerUIDComboBox - Control
		Me.AccountManagerUIDComboBox = New ComboBox With {.Name = "AccountManagerUIDComboBox",
														  .Height = 23}
		Me.AccountManagerUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		' The account manager combo is optional and has no asterisk in its label.
		Me.AccountManagerUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' AccountManagerUIDComboBox - Label
		Me.AccountManagerUIDComboBox_Label = New Label With {.Caption = "Account Manager:"}
		Me.AccountManagerUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' CreditDaysTextBox - Control
		Me.CreditDaysTextBox = New MaskedNumericTextBox(Of Int32) With {.Name = "CreditDaysTextBox",
																		.MinValue = 0,
																		.MaxValue = 2000000000,
																		.MaxLength = 10,
																		.FormatString = "n0",
																		.Height = 23}
		' MinValue 0 and MaxValue 2000000000 stay inside Int32, whose maximum is 2147483647.
		' MaxLength 10 equals the digit count of 2000000000, so the full limit can be typed but
		' not an eleventh digit. "n0" shows whole numbers with group separators, for example 1500
		' as 1,500.
		Me.CreditDaysTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.CreditDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' CreditDaysTextBox - Label
		Me.CreditDaysTextBox_Label = New Label With {.Caption = "Credit Days:"}
		Me.CreditDaysTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' CreditDaysGraceTextBox - Control
		Me.CreditDaysGraceTextBox = New MaskedNumericTextBox(Of Int32) With {.Name = "CreditDaysGraceTextBox",
																			 .MinValue = 0,
																			 .MaxValue = 2000000000,
																			 .MaxLength = 10,
																			 .FormatString = "n0",
																			 .Height = 23}
		' It has the same range, length and format as CreditDaysTextBox, so both accept 0 through
		' 2000000000 whole days.
		Me.CreditDaysGraceTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.CreditDaysGraceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' CreditDaysGraceTextBox - Label
		Me.CreditDaysGraceTextBox_Label = New Label With {.Caption = "Credit Days Grace:"}
		Me.CreditDaysGraceTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' CreditFromTypeIDComboBox - Control
		Me.CreditFromTypeIDComboBox = New ComboBox With {.Name = "CreditFromTypeIDComboBox",
														 .Height = 23}
		Me.CreditFromTypeIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		' An optional combo in the Clients group with no required flag.
		Me.CreditFromTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' CreditFromTypeIDComboBox - Label
		Me.CreditFromTypeIDComboBox_Label = New Label With {.Caption = "Credit From:"}
		Me.CreditFromTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' CreditLimitTextBox - Control
		Me.CreditLimitTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditLimitTextBox",
																		   .MinValue = 0,
																		   .MaxValue = 1000000000000D,
																		   .MaxLength = 13,
																		   .FormatString = "c2",
																		   .Height = 23}
		' The range is 0 to 1000000000000. That upper bound has 13 digits, which matches MaxLength
		' 13. "c2" shows two decimals with the currency symbol, and negative limits are rejected
		' by MinValue 0.
		Me.CreditLimitTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.CreditLimitTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' CreditLimitTextBox - Label
		Me.CreditLimitTextBox_Label = New Label With {.Caption = "Credit Limit:"}
		Me.CreditLimitTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' CreditLimitGraceTextBox - Control
		Me.CreditLimitGraceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditLimitGraceTextBox",
																				.MinValue = 0,
																				.MaxValue = 1000000000000D,
																				.MaxLength = 13,
																				.FormatString = "c2",
																				.Height = 23}
		' It has the same bounds and format as CreditLimitTextBox, so the grace amount can equal,
		' but not exceed, the credit limit's maximum.
		Me.CreditLimitGraceTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.CreditLimitGraceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' CreditLimitGraceTextBox - Label
		Me.CreditLimitGraceTextBox_Label = New Label With {.Caption = "Credit Limit Grace:"}
		Me.CreditLimitGraceTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' DefaultDeliveryMethodIDComboBox - Control
		Me.DefaultDeliveryMethodIDComboBox = New ComboBox With {.Name = "DefaultDeliveryMethodIDComboBox",
																.Height = 23}
		Me.DefaultDeliveryMethodIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		' Default delivery method is optional and Enabled.
		Me.DefaultDeliveryMethodIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' DefaultDeliveryMethodIDComboBox - Label
		Me.DefaultDeliveryMethodIDComboBox_Label = New Label With {.Caption = "Default Delivery Method:"}
		Me.DefaultDeliveryMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' DefaultMarginTextBox - Control
		Me.DefaultMarginTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DefaultMarginTextBox",
																			 .MinValue = 0,
																			 .MaxValue = 100000000000D,
																			 .MaxLength = 28,
																			 .FormatString = "p2",
																			 .Height = 23}
		' "p2" is the standard .NET percent format, which multiplies by 100. A stored 0.125
		' therefore shows as 12.50 % in an English culture, while the label says "(%)". MinValue 0
		' allows no negative margin. MaxLength 28 is wider than the 12 digits of MaxValue.
		Me.DefaultMarginTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.DefaultMarginTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' DefaultMarginTextBox - Label
		Me.DefaultMarginTextBox_Label = New Label With {.Caption = "Default Margin (%):"}
		Me.DefaultMarginTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' DeliveryDayOfWeekIDComboBox - Control
		Me.DeliveryDayOfWeekIDComboBox = New ComboBox With {.Name = "DeliveryDayOfWeekIDComboBox",
															.Height = 23}
		Me.DeliveryDayOfWeekIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		' Preferred delivery day is optional, unlike the direct debit type below.
		Me.DeliveryDayOfWeekIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' DeliveryDayOfWeekIDComboBox - Label
		Me.DeliveryDayOfWeekIDComboBox_Label = New Label With {.Caption = "Preferred Delivery Day:"}
		Me.DeliveryDayOfWeekIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' DirectDebitScheduleTypeIDComboBox - Control
		Me.DirectDebitScheduleTypeIDComboBox = New ComboBox With {.Name = "DirectDebitScheduleTypeIDComboBox",
																  .IsRequired = True,
																  .Height = 23}
		Me.DirectDebitScheduleTypeIDComboBox.ControlPermissions.SecurityGroup = "Clients"
		' A required combo. Its label "Direct Debit Type: *" carries the matching asterisk.
		Me.DirectDebitScheduleTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' DirectDebitScheduleTypeIDComboBox - Label
		Me.DirectDebitScheduleTypeIDComboBox_Label = New Label With {.Caption = "Direct Debit Type: *"}
		Me.DirectDebitScheduleTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' DiscPercentTextBox - Control
		Me.DiscPercentTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DiscPercentTextBox",
																		   .MinValue = -100000000000D,
																		   .MaxValue = 100000000000D,
																		   .MaxLength = 28,
																		   .FormatString = "p2",
																		   .Height = 23}
		' Unlike the margin box, MinValue is negative (-100000000000), so a negative discount is
		' accepted. With "p2", a stored 0.05 shows as 5.00 % and -0.05 as -5.00 %.
		Me.DiscPercentTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.DiscPercentTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' DiscPercentTextBox - Label
		Me.DiscPercentTextBox_Label = New Label With {.Caption = "Discount (%):"}
		Me.DiscPercentTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' IsAllowedSalesCheckBox - Control
		Me.IsAllowedSalesCheckBox = New CheckBox With {.Name = "IsAllowedSalesCheckBox",
													   .Height = 23}
		Me.IsAllowedSalesCheckBox.ControlPermissions.SecurityGroup = "Clients"
		' Allow sales and send statements are both Enabled checkboxes in the Clients group.
		Me.IsAllowedSalesCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' IsAllowedSalesCheckBox - Label
		Me.IsAllowedSalesCheckBox_Label = New Label With {.Caption = "Allow Sales?:"}
		Me.IsAllowedSalesCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' IsSentStatementsCheckBox - Control
		Me.IsSentStatementsCheckBox = New CheckBox With {.Name = "IsSentStatementsCheckBox",
														 .Height = 23}
		Me.IsSentStatementsCheckBox.ControlPermissions.SecurityGroup = "Clients"
		' Mirrors IsAllowedSalesCheckBox.
		Me.IsSentStatementsCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' IsSentStatementsCheckBox - Label
		Me.IsSentStatementsCheckBox_Label = New Label With {.Caption = "Send Statements?:"}
		Me.IsSentStatementsCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' NotesTextBox - Control
		Me.NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox",
													 .MaxLength = 250000,
													 .IsMultiLine = True,
													 .Height = 23}
		' Multi-line notes capped at 250000 characters. Height 23 is set the same as on the
		' single-line boxes.
		Me.NotesTextBox.ControlPermissions.SecurityGroup = "Clients"
		Me.NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' NotesTextBox - Label
		Me.NotesTextBox_Label = New Label With {.Caption = "Notes:"}
		Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' PickListAndDispatchNotesTextBox - Control
		Me.PickListAndDispatchNotesTextBox = New NonMaskedTextBox With {.Name = "PickListAndDispatchNotesTextBox",
																		.MaxLength = 250000,
																		.IsMultiLine = True,
																		.Height = 23}
		Me.PickListAndDispatchNotesTextBox.ControlPermissions.SecurityGroup = "Clients"
		' Set up like NotesTextBox, with the same 250000-character cap and multi-line mode.
		Me.PickListAndDispatchNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' PickListAndDispatchNotesTextBox - Label
		Me.PickListAndDispatchNotesTextBox_Label = New Label With {.Caption = "Pick List & Dispatch Notes:"}
		Me.PickListAndDispatchNotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' SageRefTextBox - Control
		Me.SageRefTextBox = New NonMaskedTextBox With {.Name = "SageRefTextBox",
													   .Height = 23}
		Me.SageRefTextBox.ControlPermissions.SecurityGroup = "Clients"
		' The reference box is Disabled at design level and has no MaxLength.
		Me.SageRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disabled

		' SageRefTextBox - Label
		Me.SageRefTextBox_Label = New Label With {.Caption = "Sage Ref:"}
		Me.SageRefTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' VATNoTextBox - Control
		Me.VATNoTextBox = New NonMaskedTextBox With {.Name = "VATNoTextBox",
													 .MaxLength = 15,
													 .Height = 23}
		Me.VATNoTextBox.ControlPermissions.SecurityGroup = "Clients"
		' VAT number is Enabled and capped at 15 characters.
		Me.VATNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

		' VATNoTextBox - Label
		Me.VATNoTextBox_Label = New Label With {.Caption = "VAT No:"}
		Me.VATNoTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		' AddressGrid - Columns
		AddressGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The six COLUMN_* entries, starting with COLUMN_ISVALID above, are built identically in
		' all three grids. Each is a Hidden TextBox column keyed by a literal name rather than a
		' data field constant.
		AddressGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		AddressGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		AddressGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' COLUMN_ERRORBUTTON is the only bookkeeping column pinned Left and the only one with a
		' number (21) in the fourth position. Its other arguments match the sibling columns.
		AddressGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		AddressGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Data columns take their names from the DAL silo Fields constants. The ID column's
		' constant is the same one passed to the Grid constructor below as its third argument.
		AddressGrid_Columns.AddressID = New GridColumn(QUAVIRA.Common.DAL.Silos.Address_List.Fields.ADDRESSID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The owning client's ID travels with each address row as a Hidden Number column.
		AddressGrid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.Address_List.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The only visible text column in this grid. It is Disabled and carries the "Clients"
		' group and the number 8000 in the eleventh position, where the hidden columns pass
		' Nothing.
		AddressGrid_Columns.FullAddress = New GridColumn(QUAVIRA.Common.DAL.Silos.Address_List.Fields.FULLADDRESS, ColumnType.TextBox, "Address", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 8000, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' vbCrLf splits the header into two lines ("Main Delivery" / "Address?"). Both
		' main-address checkbox columns are Disabled and centred.
		AddressGrid_Columns.IsMainDeliveryAddress = New GridColumn(QUAVIRA.Common.DAL.Silos.Address_List.Fields.ISMAINDELIVERYADDRESS, ColumnType.CheckBox, "Main Delivery" & vbCrLf & "Address?", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Mirrors the delivery column, with the same width argument 60, Disabled state and
		' centring.
		AddressGrid_Columns.IsMainInvoiceAddress = New GridColumn(QUAVIRA.Common.DAL.Silos.Address_List.Fields.ISMAININVOICEADDRESS, ColumnType.CheckBox, "Main Invoice" & vbCrLf & "Address?", 60, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The edit column is a Button type with caption ">>", pinned Right and Enabled. The True
		' in the seventh position appears only on the three edit-button columns. It uses the
		' "Addresses" group, so it matches Address_AddAddress_ClientButton rather than the grid's
		' "Clients".
		AddressGrid_Columns.EditAddress_ClientButton = New GridColumn("ADDRESSGRID_EDITADDRESS_CLIENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Addresses", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' The columns above are assigned before this line, and the Grid then receives the
		' structure's type together with the key field constant. Across the three grids, the
		' boolean arguments differ only in position: ContactGrid sets the fifth to True,
		' ContactLogGrid the third, and AddressGrid none.
		Me.AddressGrid = New Grid("AddressGrid",
								  GetType(AddressGrid_Columns),
								  QUAVIRA.Common.DAL.Silos.Address_List.Fields.ADDRESSID,
								  PermissionType.Enabled,
								  False, False, False, False, False, False, "Clients",
								  False, Nothing, Nothing, Nothing, False, False)

		' ContactGrid - Columns
		ContactGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Same bookkeeping set as in AddressGrid, so any change to one set is expected to be
		' repeated in all three grids.
		ContactGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' ClientID through TitleID are all Hidden and unlabelled. They keep these contact fields,
		' including SupplierID, with each row without showing them.
		ContactGrid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.ContactID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.FirstName = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.FIRSTNAME, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.HomePhone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.HOMEPHONE, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.IsActive = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.IsPOContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISPOCONTACT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.LastName = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.LASTNAME, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.MobilePhone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.MOBILEPHONE, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.Notes = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.NOTES, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.OfficePhone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.OFFICEPHONE, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.SupplierID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.SUPPLIERID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.TitleID = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.TITLEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The first visible column. From here to EmailAddress, each is Disabled in the Clients
		' group, with 101, 50, 50 and 100 in the eleventh position.
		ContactGrid_Columns.ContactShortName = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME, ColumnType.TextBox, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.Position = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.POSITION, ColumnType.TextBox, "Position", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.Phone = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.PHONE, ColumnType.TextBox, "Phone", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.EmailAddress = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.EMAILADDRESS, ColumnType.TextBox, "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The invoice, statement and key contact checkbox columns are the only Enabled data
		' columns in any of the three grids. This makes ContactGrid the one grid whose cells are
		' open to editing at design level.
		ContactGrid_Columns.IsInvoiceContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISINVOICECONTACT, ColumnType.CheckBox, "Invoice" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.IsStatementContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISSTATEMENTCONTACT, ColumnType.CheckBox, "Statement" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactGrid_Columns.IsKeyContact = New GridColumn(QUAVIRA.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, ColumnType.CheckBox, "Key" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The edit button uses "Contacts", matching Contact_AddContactButton.
		ContactGrid_Columns.EditContactButton = New GridColumn("CONTACTGRID_EDITCONTACTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Contacts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' It differs from AddressGrid only by True in the fifth boolean position, plus its own
		' name, column type and CONTACTID key.
		Me.ContactGrid = New Grid("ContactGrid",
								  GetType(ContactGrid_Columns),
								  QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTID,
								  PermissionType.Enabled,
								  False, False, False, False, True, False, "Clients",
								  False, Nothing, Nothing, Nothing, False, False)

		' ContactLogGrid - Columns
		ContactLogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' ClientID, ContactLogID and TrafficLightID are kept Hidden as Number columns.
		ContactLogGrid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.ContactLogID = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.TrafficLightID = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' A TextBox column holding a date-time, formatted twice with "ddd dd MMM yyyy":
		' abbreviated weekday, two-digit day, abbreviated month name and four-digit year, with no
		' time. It is centred and has 140 in the fourth position.
		ContactLogGrid_Columns.AddedDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ADDEDDATETIME, ColumnType.TextBox, "Contact Date", 140, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
		' The initials columns carry 4 in the eleventh position. ActionByUserInitials repeats this
		' value.
		ContactLogGrid_Columns.AddedByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ADDEDBYUSERINITIALS, ColumnType.TextBox, "Contact By", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.Subject = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.SUBJECT, ColumnType.TextBox, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.ContactName = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTNAME, ColumnType.TextBox, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.ShortNotes = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.SHORTNOTES, ColumnType.TextBox, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 103, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The action due date uses "dd MMM yyyy", the same as the added date minus the weekday.
		ContactLogGrid_Columns.ActionDate = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONDATE, ColumnType.TextBox, "Action Due", 90, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
		' The header splits over two lines ("Action" / "By") through vbCrLf.
		ContactLogGrid_Columns.ActionByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONBYUSERINITIALS, ColumnType.TextBox, "Action" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		ContactLogGrid_Columns.ActionPriorityName = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.ACTIONPRIORITYNAME, ColumnType.TextBox, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 15, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The completion column is the only one that shows time, using "HH:mm" on a 24-hour clock,
		' so 14:05 stays 14:05 rather than 2:05.
		ContactLogGrid_Columns.CompletedDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME, ColumnType.TextBox, "Completed Date", 140, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
		ContactLogGrid_Columns.ContactLogStatusName = New GridColumn(QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGSTATUSNAME, ColumnType.TextBox, "Status", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 15, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The edit button uses "Contact Log", matching ContactLog_AddContactLog_ClientButton.
		ContactLogGrid_Columns.EditContactLog_ClientButton = New GridColumn("CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' It differs from AddressGrid only by True in the third boolean position, plus its own
		' name, column type and CONTACTLOGID key.
		Me.ContactLogGrid = New Grid("ContactLogGrid",
			GetType(ContactLogGrid_Columns),
			QUAVIRA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID,
			PermissionType.Enabled,
			False, False, True, False, False, False, "Clients",
			False, Nothing, Nothing, Nothing, False, False)

		' The list order is the order in which the tabs were created. "Main" matches MainTab.Name.
		' The List holds the Tab objects as they are now, so later reassigning a tab property does
		' not change this strip.
		Me.Tabs = New TabStrip(New List(Of Tab) From {Me.MainTab,
													  Me.AccountDetailsTab,
													  Me.AddressTab,
													  Me.ContactTab,
													  Me.ContactLogTab
													 }, "Main")
		' Runs last, after every tab exists, and needs _cfg from the constructor's first step.
		Me.Tabs.UseCustomKeyHandlers(Me._cfg)

	End Sub

#End Region

#Region "Grid Columns"

	''' <summary>
	''' A Structure holding only Shared properties. Its type serves as the column set handed to
	''' Grid, and its values are filled in the constructor. Because the properties are Shared, each
	''' construction replaces them for all Fields instances. Adding a column needs both a property
	''' here and an assignment before the Grid is created.
	''' </summary>
	Friend Structure AddressGrid_Columns
		Public Shared Property COLUMN_ISVALID As GridColumn
		Public Shared Property COLUMN_HASCHANGED As GridColumn
		Public Shared Property COLUMN_ISDELETED As GridColumn
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn
		Public Shared Property AddressID As GridColumn
		Public Shared Property ClientID As GridColumn
		Public Shared Property FullAddress As GridColumn
		Public Shared Property IsMainDeliveryAddress As GridColumn
		Public Shared Property IsMainInvoiceAddress As GridColumn
		Public Shared Property EditAddress_ClientButton As GridColumn
	End Structure

	''' <summary>
	''' Every ContactGrid column assigned in the constructor has its property here, in the same
	''' order.
	''' </summary>
	Friend Structure ContactGrid_Columns
		Public Shared Property COLUMN_ISVALID As GridColumn
		Public Shared Property COLUMN_HASCHANGED As GridColumn
		Public Shared Property COLUMN_ISDELETED As GridColumn
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn
		Public Shared Property ClientID As GridColumn
		Public Shared Property ContactID As GridColumn
		Public Shared Property FirstName As GridColumn
		Public Shared Property HomePhone As GridColumn
		Public Shared Property IsActive As GridColumn
		Public Shared Property IsPOContact As GridColumn
		Public Shared Property LastName As GridColumn
		Public Shared Property MobilePhone As GridColumn
		Public Shared Property Notes As GridColumn
		Public Shared Property OfficePhone As GridColumn
		Public Shared Property SupplierID As GridColumn
		Public Shared Property TitleID As GridColumn
		Public Shared Property ContactShortName As GridColumn
		Public Shared Property Position As GridColumn
		Public Shared Property Phone As GridColumn
		Public Shared Property EmailAddress As GridColumn
		Public Shared Property IsInvoiceContact As GridColumn
		Public Shared Property IsStatementContact As GridColumn
		Public Shared Property IsKeyContact As GridColumn
		Public Shared Property EditContactButton As GridColumn
	End Structure

	''' <summary>
	''' Every ContactLogGrid column assigned in the constructor has its property here, ending with
	''' the edit button column.
	''' </summary>
	Friend Structure ContactLogGrid_Columns
		Public Shared Property COLUMN_ISVALID As GridColumn
		Public Shared Property COLUMN_HASCHANGED As GridColumn
		Public Shared Property COLUMN_ISDELETED As GridColumn
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn
		Public Shared Property ClientID As GridColumn
		Public Shared Property ContactLogID As GridColumn
		Public Shared Property TrafficLightID As GridColumn
		Public Shared Property AddedDateTime As GridColumn
		Public Shared Property AddedByUserInitials As GridColumn
		Public Shared Property Subject As GridColumn
		Public Shared Property ContactName As GridColumn
		Public Shared Property ShortNotes As GridColumn
		Public Shared Property ActionDate As GridColumn
		Public Shared Property ActionByUserInitials As GridColumn
		Public Shared Property ActionPriorityName As GridColumn
		Public Shared Property CompletedDateTime As GridColumn
		Public Shared Property ContactLogStatusName As GridColumn
		Public Shared Property EditContactLog_ClientButton As GridColumn
	End Structure

#End Region

End Class

End Namespace
