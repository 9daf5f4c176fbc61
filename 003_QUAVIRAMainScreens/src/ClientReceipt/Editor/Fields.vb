' Builds the controls and state for a client receipt editor screen and exposes them through the
' IFields interface. The constructor stores the configuration and then creates each control with
' its caption, size, validation limits and display format. It also assigns each control a security
' group and, for input controls, a design permission type. The control properties are filled only
' by the constructor. The plain value properties, such as ClientReceiptID and
' OutstandingReceiptAmt, hold no control and start as Nothing.
Imports CloudStreet

Namespace ClientReceipt.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)

		' The configuration is kept in a read-only field, so it is fixed for the life of this
		' instance.
		_cfg = configuration

		HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label() With {
					.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
					.ForeColor = System.Drawing.Color.White,
					.Caption = "Sale Receipt"
					}

		' The subtitle label is given no caption here, so it starts empty while the title starts
		' as "Sale Receipt".
		HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label() With {
					.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
					.ForeColor = Color.Yellow
					}

		' The ampersand in "&Close" makes Alt+C the WinForms access key, and "&Save" below does
		' the same with Alt+S.
		MainCancelButton = New WinForms.Controls.Buttons.Button() With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False
				}

		' Save is flagged IsDataAction and joins the "Sales" group, while Close gets neither
		' setting.
		MainSaveButton = New WinForms.Controls.Buttons.Button() With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
				}
		MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
		' The voucher number edit button sets IsDataAction to False, unlike Save and the client
		' selector button.
		Main_EditVoucherNoButton = New WinForms.Controls.Buttons.Button() With {
				.Caption = ">>",
				.Name = "EditVoucherNo",
				.Height = 23,
				.IsDataAction = False
						}
		Main_EditVoucherNoButton.ControlPermissions.SecurityGroup = "Sales"

		' This button and the ClientIDSelector text box sit next to the separate ClientID
		' property, which holds a nullable integer rather than the typed text.
		ClientIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .IsDataAction = True}
		ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

		ClientIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
			.IsRequired = True,
			.Name = "ClientIDSelector"
		}
		ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
		' ClientIDSelector, ChangeTextBox, Client_BalanceTextBox and LocationNameTextBox get
		' DesignPermissionType NONE. The other input controls get READ.
		ClientIDSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NONE

		' A trailing asterisk in a caption marks a required field. The four controls set with
		' IsRequired (client, payment type, receipt date and amount received) have captions ending
		' in "*", so keep the two in step when changing either.
		ClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Client: *"}
		ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"


		' PaymentMethodIDComboBox
		PaymentMethodIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox() With {
				.Name = "PaymentMethodIDComboBox",
				.IsRequired = True,
				.Height = 23
				}
		PaymentMethodIDComboBox.ControlPermissions.SecurityGroup = "Sales"
		PaymentMethodIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.READ

		PaymentMethodIDComboBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Payment Type: *"}
		PaymentMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

		' Both limit literals use 01 for day and month, so CDate reads them as the same date
		' whether the culture puts the day or the month first. The format string shows a 24-hour
		' clock, for example 13:05 rather than 1:05.
		ReceiptDateTimeDateTimePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker With {
				.Name = "ReceiptDateTimeDateTimePicker",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900 00:00"),
				.MaxValue = CDate("01/01/2050 00:00"),
				.FormatString = "dd/MM/yyyy HH:mm",
				.Height = 23
				}
		' The receipt date picker and its label are the only controls put in the "Sales Receipt
		' Date" group instead of "Sales". Access to the date can therefore be controlled apart
		' from the rest of the screen.
		ReceiptDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Sales Receipt Date"
		ReceiptDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.READ

		ReceiptDateTimeDateTimePicker_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Receipt Date: *"}
		ReceiptDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Sales Receipt Date"

		' With MaxLength 4 the voucher field accepts at most four characters, for example 9999.
		VoucherNoTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
				.Name = "VoucherNoTextTextBox",
				.MaxLength = 4,
				.Height = 23
				}
		VoucherNoTextTextBox.ControlPermissions.SecurityGroup = "Sales"
		VoucherNoTextTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.READ

		VoucherNoTextTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Voucher No:"}
		VoucherNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

		' The MaxValue 1000000000000 has exactly 13 digits, which matches MaxLength 13, and
		' MinValue 0 rejects negative amounts. The "c2" format shows currency with two decimal
		' places.
		Amount_TenderedTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
				.Name = "Amount_TenderedTextBox",
				.MinValue = 0,
				.MaxValue = 1000000000000D,
				.MaxLength = 13,
				.FormatString = "c2",
				.Height = 23
				}
		Amount_TenderedTextBox.ControlPermissions.SecurityGroup = "Sales"
		Amount_TenderedTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.READ

		Amount_TenderedTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Amount Tendered:"}
		Amount_TenderedTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

		' The change box has no MinValue, MaxValue or MaxLength, unlike the tendered and received
		' amount boxes. The client balance box below is set up the same way.
		ChangeTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
				.Name = "ChangeTextBox",
				.FormatString = "c2",
				.Height = 23
				}
		ChangeTextBox.ControlPermissions.SecurityGroup = "Sales"
		ChangeTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NONE

		ChangeTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Change:"}
		ChangeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

		Client_BalanceTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
				.Name = "Client_BalanceTextBox",
				.FormatString = "c2",
				.Height = 23
				}
		Client_BalanceTextBox.ControlPermissions.SecurityGroup = "Sales"
		Client_BalanceTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NONE

		Client_BalanceTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Client Balance:"}
		Client_BalanceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

		LocationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "LocationNameTextBox", .Height = 23}
		LocationNameTextBox.ControlPermissions.SecurityGroup = "Sales"
		LocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.NONE

		LocationNameTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Depot:"}
		LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

		' ReceiptAmtTextBox
		ReceiptAmtTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
		.Name = "ReceiptAmtTextBox",
				.IsRequired = True,
				.MinValue = 0,
				.MaxValue = 1000000000000D,
				.MaxLength = 13,
				.FormatString = "c2",
				.Height = 23
				}
		ReceiptAmtTextBox.ControlPermissions.SecurityGroup = "Sales"
		ReceiptAmtTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.READ

		ReceiptAmtTextBox_Label = New WinForms.Controls.Labels.Label() With {.Caption = "Amount Received: *"}
		ReceiptAmtTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

	End Sub

	Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
	''' <summary>
	''' The user-info label is not created in the constructor, so it starts as Nothing, unlike the
	''' other two header labels.
	''' </summary>
	Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

	''' <summary>
	''' The screen ID defaults to 728 and is nullable, so it can be cleared to Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 728

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditVoucherNoButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These value properties are not tied to any control, and each starts as Nothing. The Boolean?
    ''' type lets IsPayment hold a third state, unset, besides True and False.
    ''' </summary>
    Public Property ClientReceiptID As Integer? = Nothing
    Public Property VoucherNo As Integer? = Nothing
    Public Property WooCommerceTransactionID As String = Nothing
    Public Property IsPayment As Boolean? = Nothing
    Public Property SalesOrderID As Integer? = Nothing
    Public Property LocationID As Integer? = Nothing
    ''' <summary>
    ''' OutstandingReceiptAmt is a nullable Decimal, which keeps "no amount known" apart from a zero
    ''' amount.
    ''' </summary>
    Public Property OutstandingReceiptAmt As Decimal? = Nothing

    Public Property ClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
	Public Property ClientID As Integer?

	Public Property PaymentMethodIDComboBox_Label As WinForms.Controls.Labels.Label
	Public Property PaymentMethodIDComboBox As WinForms.Controls.ComboBoxes.ComboBox

	Public Property ReceiptDateTimeDateTimePicker_Label As WinForms.Controls.Labels.Label
	Public Property ReceiptDateTimeDateTimePicker As CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker

	Public Property VoucherNoTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
	Public Property VoucherNoTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

	Public Property Amount_TenderedTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
	Public Property Amount_TenderedTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

	Public Property ChangeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
	Public Property ChangeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

	Public Property Client_BalanceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
	Public Property Client_BalanceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

	Public Property LocationNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
	Public Property LocationNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

	Public Property ReceiptAmtTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
	''' <summary>
	''' Every control property has a public setter, so a control built in the constructor can be
	''' replaced after construction.
	''' </summary>
	Public Property ReceiptAmtTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

End Class
End Namespace
