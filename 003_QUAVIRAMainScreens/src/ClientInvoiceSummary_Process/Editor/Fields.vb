' Builds the controls for the invoice summary processing editor: header labels, Save and Close
' buttons, and five input controls, each with its own caption label. Every input control and its
' label is put in the "Sales" security group. The email and processing text boxes get a Disabled
' design permission, while the three check boxes and the combo box get Editable. The controls are
' only created here and exposed as properties for other code to place. The record values (summary
' ID, client name, contact name, sent date) are held alongside them.
Imports CloudStreet.WinForms.Controls.Labels

Imports CloudStreet.WinForms.Controls.Buttons

Imports CloudStreet.WinForms.Interfaces

Imports CSLabel = CloudStreet.WinForms.Controls.Labels.Label

Imports NonMaskedTextBox = CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

Imports CheckBox = CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

Imports ComboBox = CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

Namespace ClientInvoiceSummary_Process.Editor

	Public Class Fields

		Implements IFields

		''' <summary>
		''' Holds the configuration passed to the constructor; being ReadOnly, it can only be
		''' assigned there.
		''' </summary>
		ReadOnly _cfg As Configuration

#Region "Control Declarations"

		Property HeaderPanelTitleLabel As CSLabel Implements IFields.HeaderPanelTitleLabel

		Property HeaderPanelSubTitleLabel As CSLabel Implements IFields.HeaderPanelSubTitleLabel

		''' <summary>
		''' Unlike the title and subtitle labels, this one is not created in the constructor, so it
		''' stays Nothing until other code assigns it.
		''' </summary>
		Property HeaderPanelUserInfoLabel As CSLabel Implements IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' Nullable and preset to 299 rather than Nothing, so it has a value as soon as the object
		''' exists.
		''' </summary>
		Property AppScreenID As Integer? = 299

		Public Property MainSaveButton As Button

		Public Property MainCancelButton As Button

		''' <summary>
		''' This value and the three after it start as Nothing and are not set by the constructor;
		''' whatever loads the record has to fill them.
		''' </summary>
		Property ClientInvoiceSummaryID As Integer? = Nothing

		Property ClientName As String = Nothing

		Property InvoiceContactName As String = Nothing

		Property SentDateTime As Date? = Nothing

#End Region

#Region "Template Instance Declarations"

		''' <summary>
		''' Each input control has a matching _Label property holding its caption. The labels get a
		''' security group but no DesignPermissionType.
		''' </summary>
		Property InvoiceContactEmailAddressTextBox_Label as CSLabel

		Property InvoiceContactEmailAddressTextBox As NonMaskedTextBox

		Property IsMarkAsSentCheckBox_Label as CSLabel

		Property IsMarkAsSentCheckBox As CheckBox

		Property IsPrintEmailIndividualInvoicesCheckBox_Label as CSLabel

		Property IsPrintEmailIndividualInvoicesCheckBox As CheckBox

		Property IsPrintEmailInvoiceSummaryCheckBox_Label as CSLabel

		Property IsPrintEmailInvoiceSummaryCheckBox As CheckBox

		Property ProcessingTextBox_Label as CSLabel

		Property ProcessingTextBox As NonMaskedTextBox

		Property CommTypeIDComboBox_Label as CSLabel

		Property CommTypeIDComboBox As ComboBox

#End Region

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' The title has a fixed caption at size 14. The subtitle below is size 12 and yellow
			' but has no caption, so its text has to be set later.
			HeaderPanelTitleLabel = New CSLabel With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Invoice Summary Processing"}
			HeaderPanelSubTitleLabel = New CSLabel With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

			' Only the Close button is given a Name. Both buttons share a height of 29 and have
			' DefaultTabStop turned off.
			MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			' IsDataAction is set only on Save, marking it as the button that acts on data. Close
			' does not get this flag.
			MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			' Only Save is put in the Sales group. The Close button has no security group set.
			MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

			InvoiceContactEmailAddressTextBox = New NonMaskedTextBox With {.Name = "InvoiceContactEmailAddressTextBox", .Height = 23}
			InvoiceContactEmailAddressTextBox.ControlPermissions.SecurityGroup = "Sales"
			' The email box is Disabled by design, while the check boxes and combo box below are
			' Editable.
			InvoiceContactEmailAddressTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
			InvoiceContactEmailAddressTextBox_Label = New CSLabel With {.Caption = "Email To:"}
			InvoiceContactEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			IsMarkAsSentCheckBox = New CheckBox With {.Name = "IsMarkAsSentCheckBox", .Height = 23}
			IsMarkAsSentCheckBox.ControlPermissions.SecurityGroup = "Sales"
			IsMarkAsSentCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
			IsMarkAsSentCheckBox_Label = New CSLabel With {.Caption = "Mark As Sent:"}
			IsMarkAsSentCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

			IsPrintEmailIndividualInvoicesCheckBox = New CheckBox With {.Name = "IsPrintEmailIndividualInvoicesCheckBox", .Height = 23}
			IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.SecurityGroup = "Sales"
			IsPrintEmailIndividualInvoicesCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
			IsPrintEmailIndividualInvoicesCheckBox_Label = New CSLabel With {.Caption = "Print Email Individual Invoices?:"}
			IsPrintEmailIndividualInvoicesCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

			IsPrintEmailInvoiceSummaryCheckBox = New CheckBox With {.Name = "IsPrintEmailInvoiceSummaryCheckBox", .Height = 23}
			IsPrintEmailInvoiceSummaryCheckBox.ControlPermissions.SecurityGroup = "Sales"
			IsPrintEmailInvoiceSummaryCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
			IsPrintEmailInvoiceSummaryCheckBox_Label = New CSLabel With {.Caption = "Print/Email Invoice Summary:"}
			IsPrintEmailInvoiceSummaryCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

			ProcessingTextBox = New NonMaskedTextBox With {.Name = "ProcessingTextBox", .Height = 23}
			ProcessingTextBox.ControlPermissions.SecurityGroup = "Sales"
			' The processing text box is also Disabled, so both text boxes on this screen carry
			' the same permission type.
			ProcessingTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
			ProcessingTextBox_Label = New CSLabel With {.Caption = "Processing:"}
			ProcessingTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			' No items or data source are given here. The combo box is created empty.
			CommTypeIDComboBox = New ComboBox With {.Name = "CommTypeIDComboBox", .Height = 23}
			CommTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
			CommTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
			CommTypeIDComboBox_Label = New CSLabel With {.Caption = "Print or Email:"}
			CommTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

		End Sub
	End Class

End Namespace
