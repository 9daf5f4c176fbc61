' Declares the state of the client details screen: the stored configuration and public
' auto-properties for the header labels, tabs, buttons, labelled inputs and grids. Only the three
' header labels are mapped to IFields members. The class constructor fills every control property.
' AppScreenID starts at a fixed value, while ClientID and IsAnonymous start as Nothing and are not
' set by the constructor.
Option Explicit On
Option Strict On
Option Infer Off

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
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common


Namespace Client.Details

Partial Public Class Fields : Implements IFields

#Region "Variables"

	''' <summary>
	''' ReadOnly, so it can be assigned only in the constructor. It is read there when the tab strip
	''' sets up its custom key handlers.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' These three are the only members bound to IFields, so code working through that interface
	''' sees the header and nothing else.
	''' </summary>
	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

	' Current Screen ID
	Public Property AppScreenID As Nullable(Of Integer) = 139

	''' <summary>
	''' Built in the constructor from the five tab properties that follow. Replacing a tab property
	''' afterwards leaves the strip with the old Tab object.
	''' </summary>
	Public Property Tabs As TabStrip
	Public Property MainTab As Tab
	Public Property AccountDetailsTab As Tab
	Public Property AddressTab As Tab
	Public Property ContactTab As Tab
	Public Property ContactLogTab As Tab

	''' <summary>
	''' Each tab with editing gets a save/cancel pair. The remaining buttons are actions and per-tab
	''' add buttons.
	''' </summary>
	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button
	Public Property AccountDetailsSaveButton As Button
	Public Property AccountDetailsCancelButton As Button
	Public Property ContactSaveButton As Button
	Public Property ContactCancelButton As Button
	Public Property AddClientButton As Button
	Public Property DeleteButton As Button
	Public Property ViewSalesOrderLine_SalesAnalysisButton As Button
	Public Property Address_AddAddress_ClientButton As Button
	Public Property Contact_AddContactButton As Button
	Public Property ContactLog_AddContactLog_ClientButton As Button
	''' <summary>
	''' The filter checkbox and its label are the only inputs with no security group.
	''' </summary>
	Public Property Contact_IsActiveFilterCheckBox As CheckBox
	Public Property Contact_IsActiveFilterCheckBox_Label As Label

	' Specify the appropriate key name (of type integer!) here
	Public Property ClientID As Nullable(Of Integer) = Nothing
	''' <summary>
	''' A nullable Boolean, so Nothing (unset) is distinct from False. Neither this property nor
	''' ClientID is assigned by the constructor.
	''' </summary>
	Public Property IsAnonymous As Nullable(Of Boolean) = Nothing

	''' <summary>
	''' Each input appears as a pair, Label then control, whose names follow the
	''' &lt;control&gt;_Label convention used in the constructor.
	''' </summary>
	Public Property ClientBalanceTextBox_Label As Label
	Public Property ClientBalanceTextBox As MaskedNumericTextBox(Of Decimal)
	Public Property ClientNameTextBox_Label As Label
	Public Property ClientNameTextBox As NonMaskedTextBox
	Public Property ClientPriceGroupIDComboBox_Label As Label
	Public Property ClientPriceGroupIDComboBox As ComboBox
	Public Property ClientShortNameTextBox_Label As Label
	Public Property ClientShortNameTextBox As NonMaskedTextBox
	Public Property ClientTypeIDComboBox_Label As Label
	Public Property ClientTypeIDComboBox As ComboBox
	Public Property IsActiveCheckBox_Label As Label
	Public Property IsActiveCheckBox As CheckBox
	Public Property IsWooCommerceCheckBox_Label As Label
	Public Property IsWooCommerceCheckBox As CheckBox
	Public Property IsWooCommerceGuestCheckBox_Label As Label
	Public Property IsWooCommerceGuestCheckBox As CheckBox
	Public Property IsWWAgencyCheckBox_Label As Label
	Public Property IsWWAgencyCheckBox As CheckBox
	Public Property KeyContactEmailTextBox_Label As Label
	Public Property KeyContactEmailTextBox As NonMaskedTextBox
	Public Property KeyContactNameTextBox_Label As Label
	Public Property KeyContactNameTextBox As NonMaskedTextBox
	Public Property KeyContactPhoneTextBox_Label As Label
	Public Property KeyContactPhoneTextBox As NonMaskedTextBox
	Public Property MainPhoneTextBox_Label As Label
	Public Property MainPhoneTextBox As NonMaskedTextBox
	Public Property AccountManagerUIDComboBox_Label As Label
	Public Property AccountManagerUIDComboBox As ComboBox
	Public Property CreditDaysTextBox_Label As Label
	''' <summary>
	''' Integer is VB's alias for Int32, so this property accepts the MaskedNumericTextBox(Of Int32)
	''' the constructor assigns. Option Strict On would reject a different type argument.
	''' </summary>
	Public Property CreditDaysTextBox As MaskedNumericTextBox(Of Integer)
	Public Property CreditDaysGraceTextBox_Label As Label
	Public Property CreditDaysGraceTextBox As MaskedNumericTextBox(Of Integer)
	Public Property CreditFromTypeIDComboBox_Label As Label
	Public Property CreditFromTypeIDComboBox As ComboBox
	Public Property CreditLimitTextBox_Label As Label
	Public Property CreditLimitTextBox As MaskedNumericTextBox(Of Decimal)
	Public Property CreditLimitGraceTextBox_Label As Label
	Public Property CreditLimitGraceTextBox As MaskedNumericTextBox(Of Decimal)
	Public Property DefaultDeliveryMethodIDComboBox_Label As Label
	Public Property DefaultDeliveryMethodIDComboBox As ComboBox
	Public Property DefaultMarginTextBox_Label As Label
	Public Property DefaultMarginTextBox As MaskedNumericTextBox(Of Decimal)
	Public Property DeliveryDayOfWeekIDComboBox_Label As Label
	Public Property DeliveryDayOfWeekIDComboBox As ComboBox
	Public Property DirectDebitScheduleTypeIDComboBox_Label As Label
	Public Property DirectDebitScheduleTypeIDComboBox As ComboBox
	Public Property DiscPercentTextBox_Label As Label
	Public Property DiscPercentTextBox As MaskedNumericTextBox(Of Decimal)
	Public Property IsAllowedSalesCheckBox_Label As Label
	Public Property IsAllowedSalesCheckBox As CheckBox
	Public Property IsSentStatementsCheckBox_Label As Label
	Public Property IsSentStatementsCheckBox As CheckBox
	Public Property NotesTextBox_Label As Label
	Public Property NotesTextBox As NonMaskedTextBox
	Public Property PickListAndDispatchNotesTextBox_Label As Label
	Public Property PickListAndDispatchNotesTextBox As NonMaskedTextBox
	Public Property SageRefTextBox_Label As Label
	Public Property SageRefTextBox As NonMaskedTextBox
	Public Property VATNoTextBox_Label As Label
	Public Property VATNoTextBox As NonMaskedTextBox

	''' <summary>
	''' The columns of these grids come from the Shared column structures, which are filled before
	''' each Grid is built.
	''' </summary>
	Public Property AddressGrid As Grid
	Public Property ContactGrid As Grid
	Public Property ContactLogGrid As Grid

#End Region

End Class

End Namespace
