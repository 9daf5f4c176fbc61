' Builds the controls and context values for the account adjustment editor screen: header labels,
' the save and close buttons, and label/input pairs for amount, date, client and depot. The
' constructor creates every control in one pass and assigns each data control and its label to the
' "Clients" security group. The amount and date inputs are required and editable, while the client
' and depot name boxes are display-only. The nullable ID properties and the sales-order and
' transaction values start as Nothing and are not set in this class.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Containers
Imports CloudStreet.WinForms.Helpers
Imports System.Drawing
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Screens.SystemNumbers
Imports CloudStreet.WinForms.Screens.Entities

Namespace ClientReceipt_Adjustment.Editor
	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

		#Region "Public Properties"

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID() As Integer? = 1040
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button

		Public Property ClientID As Integer? = Nothing
		Public Property ClientReceiptID As Integer? = Nothing
		Public Property LocationID As Integer? = Nothing
        Public Property PaymentMethodID As Integer? = Nothing
		Public Property VoucherNo As Integer? = Nothing
        Public Property WooCommerceTransactionID As String = Nothing
        Public Property IsPayment As Boolean? = Nothing
		Public Property SalesOrderID As Integer? = Nothing

		Public Property ReceiptAmtTextBox_Label As Label
		Public Property ReceiptAmtTextBox As MaskedNumericTextBox(Of Decimal)

		Public Property ReceiptDateTimeDateTimePicker_Label As Label
		Public Property ReceiptDateTimeDateTimePicker As DateTimePicker

		Public Property ClientNameTextBox_Label As Label
		Public Property ClientNameTextBox As NonMaskedTextBox

		Public Property LocationNameTextBox_Label As Label
		Public Property LocationNameTextBox As NonMaskedTextBox

		#End Region 'Public Properties

		#Region "Constructors"

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' The title caption is fixed here, while the subtitle below gets only a font and
			' colour, so its text must be assigned elsewhere before it shows anything.
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14),
				.ForeColor = Color.White,
				.Caption = "Account Adjustment"
			}

			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12),
				.ForeColor = Color.Yellow
			}

            MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Height = 29,
            .Caption = "&Close",
            .DefaultTabStop = False
            }

			' Unlike the close button, the save button has no Name, and it is the only button
			' flagged as a data action and placed under the "Clients" group.
			MainSaveButton = New Button With {
				.Height = 29,
				.IsDataAction = True,
				.Caption = "&Save",
				.DefaultTabStop = False
			}
			MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

			' The bounds allow negative adjustments down to minus 1000000000000. The upper bound
			' 1000000000000 has exactly 13 digits, matching MaxLength. The "c2" format shows the
			' value as currency with two decimals.
			ReceiptAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
				.Name = "ReceiptAmtTextBox",
				.IsRequired = True,
				.MinValue = -1000000000000D,
				.MaxValue = 1000000000000D,
				.MaxLength = 13,
				.FormatString = "c2",
				.Height = 23
			}
			ReceiptAmtTextBox.ControlPermissions.SecurityGroup = "Clients"
			' Edit lets the amount be changed, in contrast to the Display permission given to the
			' name boxes below.
			ReceiptAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
			' The trailing asterisk in the caption matches IsRequired on the control it labels.
			ReceiptAmtTextBox_Label = New Label With {
				.Caption = "Adjustment Amount: *"
			}
			ReceiptAmtTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			' Day and month are both 01 in these bounds, so CDate gives the same dates whichever
			' day/month order the current culture uses. The format shows a 24-hour time, for
			' example 05/03/2024 14:30.
			ReceiptDateTimeDateTimePicker = New DateTimePicker With {
				.Name = "ReceiptDateTimeDateTimePicker",
				.IsRequired = True,
				.MinValue = CDate("01/01/1900 00:00"),
				.MaxValue = CDate("01/01/2050 00:00"),
				.FormatString = "dd/MM/yyyy HH:mm",
				.Height = 23
			}
			ReceiptDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Clients"
			ReceiptDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
			ReceiptDateTimeDateTimePicker_Label = New Label With {
				.Caption = "Adjustment Date: *"
			}
			ReceiptDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Clients"


			ClientNameTextBox = New NonMaskedTextBox With {
				.Name = "ClientNameTextBox",
				.Height = 23
			}
			ClientNameTextBox.ControlPermissions.SecurityGroup = "Clients"
			' Display makes the client name show-only, so the name is not edited on this screen.
			ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Display
			ClientNameTextBox_Label = New Label With {
				.Caption = "Client:"
			}
			ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

			LocationNameTextBox = New NonMaskedTextBox With {
				.Name = "LocationNameTextBox",
				.Height = 23
			}
			LocationNameTextBox.ControlPermissions.SecurityGroup = "Clients"
			LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Display
			LocationNameTextBox_Label = New Label With {
				.Caption = "Depot:"
			}
			LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

		End Sub

		#End Region 'Constructors

	End Class
End Namespace
