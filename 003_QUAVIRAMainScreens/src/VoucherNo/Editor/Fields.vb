' Builds every control and caption label the voucher editor screen shows, and holds the number of
' the current voucher. The constructor creates each control with its size, format and permissions.
' DataBinder later writes record values into these same instances through the shared
' configuration. All inputs and labels belong to the Sales security group, and the boxes marked
' required carry an asterisk in their caption.
Imports CloudStreet.WinForms, CloudStreet.WinForms.Controls, CloudStreet.WinForms.Controls.Labels, CloudStreet.WinForms.Controls.Buttons, CloudStreet.WinForms.Controls.ComboBoxes, CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Containers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports CloudStreet.Reporting

Namespace VoucherNo.Editor

	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			' The title text is fixed in white 14-point type, while the subtitle starts empty in
			' yellow 12-point type.
			Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Select Gift Voucher"}
			Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

			' Neither header button is a default tab stop, so tabbing skips them by default.
			Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			' Only the save button is flagged as a data action and tied to the Sales group; the
			' close button has no permission group.
			Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			Me.MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

			' Each data box follows the same pattern: required where the field must be filled, 23
			' pixels high, and using the VisibleWithNoAccess design permission.
			Me.ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox", .IsRequired = True, .Height = 23}
			Me.ClientNameTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleWithNoAccess
			Me.ClientNameTextBox_Label = New Label With {.Caption = "Client: *"}
			Me.ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			' The currency boxes hold decimals and display them with the c2 format. For example,
			' 12.5 appears as a currency amount with two decimals, such as £12.50 under a UK
			' culture.
			Me.ValueRemainingTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ValueRemainingTextBox", .IsRequired = True, .FormatString = "c2", .Height = 23}
			Me.ValueRemainingTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.ValueRemainingTextBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleWithNoAccess
			Me.ValueRemainingTextBox_Label = New Label With {.Caption = "Value Remaining: *"}
			Me.ValueRemainingTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			Me.VoucherNoTextTextBox = New NonMaskedTextBox With {.Name = "VoucherNoTextTextBox", .IsRequired = True, .Height = 23}
			Me.VoucherNoTextTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.VoucherNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleWithNoAccess
			Me.VoucherNoTextTextBox_Label = New Label With {.Caption = "Voucher No: *"}
			Me.VoucherNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			Me.VoucherValueTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "VoucherValueTextBox", .IsRequired = True, .FormatString = "c2", .Height = 23}
			Me.VoucherValueTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.VoucherValueTextBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleWithNoAccess
			Me.VoucherValueTextBox_Label = New Label With {.Caption = "Voucher Value: *"}
			Me.VoucherValueTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			' The web shop reference is the only optional data box, so its caption has no
			' asterisk.
			Me.WooCommerceVoucherNoTextBox = New NonMaskedTextBox With {.Name = "WooCommerceVoucherNoTextBox", .Height = 23}
			Me.WooCommerceVoucherNoTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.WooCommerceVoucherNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.VisibleWithNoAccess
			Me.WooCommerceVoucherNoTextBox_Label = New Label With {.Caption = "Web Shop Reference:"}
			Me.WooCommerceVoucherNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			Me.SearchTextBox = New NonMaskedTextBox With {.Name = "SearchTextBox", .Height = 23}
			Me.SearchTextBox.ControlPermissions.SecurityGroup = "Sales"
			' Only the search box uses ViewOnlyOrHidden rather than VisibleWithNoAccess. It is not
			' filled from the record; DataBinder reads it only when no voucher is loaded.
			Me.SearchTextBox.ControlPermissions.DesignPermissionType = PermissionType.ViewOnlyOrHidden
			Me.SearchTextBox_Label = New Label With {.Caption = "Search:"}
			Me.SearchTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

		End Sub

		''' <summary>
		''' Fixed screen identifier, which is not part of the IFields contract.
		''' </summary>
		Public Property AppScreenID As Integer? = 347

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button

		''' <summary>
		''' Key of the voucher being edited. Nothing means no record is loaded, and the binder then
		''' leaves the record boxes as they are.
		''' </summary>
		Public Property VoucherNo As Integer? = Nothing

		Public Property ClientNameTextBox_Label As Label
		Public Property ClientNameTextBox As NonMaskedTextBox

		Public Property ValueRemainingTextBox_Label As Label
		Public Property ValueRemainingTextBox As MaskedNumericTextBox(Of Decimal)

		Public Property VoucherNoTextTextBox_Label As Label
		Public Property VoucherNoTextTextBox As NonMaskedTextBox

		Public Property VoucherValueTextBox_Label As Label
		Public Property VoucherValueTextBox As MaskedNumericTextBox(Of Decimal)

		Public Property WooCommerceVoucherNoTextBox_Label As Label
		Public Property WooCommerceVoucherNoTextBox As NonMaskedTextBox

		Public Property SearchTextBox_Label As Label
		Public Property SearchTextBox As NonMaskedTextBox

	End Class

End Namespace
