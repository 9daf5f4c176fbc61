' Builds and holds the controls and context values for a sales order credit line editor; nothing
' here loads, reads or saves data. The constructor keeps the configuration, then creates the
' header labels, the three main buttons, and each input control with its caption label, setting
' name, height, format, range and required flags. Every input and caption label goes into the
' "Sales" security group. Editable inputs get design permission Allow and display-only inputs get
' ReadOnly. The nullable ID, flag and rate properties start as Nothing and carry the editing
' context set by other code.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Main.Screens.SalesOrderCreditLine.Editor

Namespace SalesOrderCreditLine.Editor
	''' <summary>
	''' Implements IFields through the three header label properties; everything else here is
	''' specific to this editor.
	''' </summary>
	Public Class Fields
		Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Private Fields "

		''' <summary>
		''' Configuration for this editor
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region


#Region " Public Properties "


		''' <summary>
		''' Navigation Bar Title (Header) Label
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		''' <summary>
		''' Navigation Bar Sub Title (Sub Header) Label
		''' </summary>
		Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		''' <summary>
		''' Navigation Bar User Information Label
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' AppScreenID that will be used to retrieve the AppScreen specific preferences
		''' </summary>
		Public Property AppScreenID As Integer? = 555


		''' <summary>
		''' Save Main Button
		''' </summary>
		Public Property MainSaveButton As Button

		''' <summary>
		''' Cancel / Close Main Button
		''' </summary>
		Public Property MainCancelButton As Button

		''' <summary>
		''' Delete Main Button
		''' </summary>
		Public Property MainDeleteButton As Button


		''' <summary>
		''' Is Cancelled
		''' </summary>
		Public Property IsCancelled As Boolean? = Nothing

		''' <summary>
		''' Is Confirmed
		''' </summary>
		Public Property IsConfirmed As Boolean? = Nothing

		''' <summary>
		''' Holds the rotation number as plain text, separate from RotationNoUnboundComboBox, which
		''' has no data binding of its own.
		''' </summary>
		Public Property RotationNo As String = Nothing

		''' <summary>
		''' Nullable, so "no credit line" stays distinct from an ID of zero.
		''' </summary>
		Public Property SalesOrderCreditLineID As Integer? = Nothing

		Public Property SalesOrderID As Integer? = Nothing


		''' <summary>
		''' These context values all start as Nothing, so callers must check HasValue before using
		''' ClientID, DispatchLocationID, PriceHasVAT, StockTypeID, ProductID or VATRate.
		''' </summary>
		Public Property ClientID As Integer? = Nothing
		Public Property DispatchLocationID As Integer? = Nothing
		Public Property PriceHasVAT As Boolean? = Nothing
		Public Property StockTypeID As Integer? = Nothing
		Public Property ProductID As Integer? = Nothing
		Public Property VATRate As Decimal? = Nothing


		''' <summary>
		''' Credit Type ID
		''' </summary>
		Public Property CreditTypeIDComboBox_Label As Label
		''' <summary>
		''' The only combo box marked IsRequired, which matches the asterisk in its caption.
		''' </summary>
		Public Property CreditTypeIDComboBox As ComboBox

		''' <summary>
		''' Notes (Public)
		''' </summary>
		Public Property NotesTextBox_Label As Label
		''' <summary>
		''' Multi-line but created with the same 23-pixel height as the single-line boxes, and
		''' capped at 255 characters.
		''' </summary>
		Public Property NotesTextBox As NonMaskedTextBox

		''' <summary>
		''' Notes (Private)
		''' </summary>
		Public Property PrivateNotesTextBox_Label As Label
		Public Property PrivateNotesTextBox As NonMaskedTextBox

		''' <summary>
		''' Client
		''' </summary>
		Public Property ClientNameTextBox_Label As Label
		''' <summary>
		''' Shows the client name only; its permission is set to ReadOnly below.
		''' </summary>
		Public Property ClientNameTextBox As NonMaskedTextBox

		''' <summary>
		''' Order Date Time
		''' </summary>
		Public Property OrderDateTimeTextBox_Label As Label
		''' <summary>
		''' Nullable DateTime, so an order with no date shows an empty box rather than a default
		''' date.
		''' </summary>
		Public Property OrderDateTimeTextBox As MaskedDateTimeTextBox(Of DateTime?)


		''' <summary>
		''' These four members work as one selector: a read-only text box shows the chosen line, the
		''' "&gt;&gt;" button is the only way to act on it, and SalesOrderLineID holds the integer
		''' key.
		''' </summary>
		Public Property SalesOrderLineIDSelector_Label As Label
		Public Property SalesOrderLineIDSelector As NonMaskedTextBox
		Public Property SalesOrderLineIDSelector_Button As Button
		Public Property SalesOrderLineID As Integer? = Nothing

		''' <summary>
		''' Credit Item Price
		''' </summary>
		Public Property CreditItemPriceTextBox_Label As Label
		''' <summary>
		''' Uses four decimal places ("c4") where the line totals use two, so a unit price keeps
		''' finer precision than the amounts derived from it.
		''' </summary>
		Public Property CreditItemPriceTextBox As MaskedNumericTextBox(Of Decimal)


		''' <summary>
		''' Credit Item Qty
		''' </summary>
		Public Property CreditItemQtyTextBox_Label As Label
		''' <summary>
		''' Quantity cannot go below zero, unlike the prices. With the "n0" format it shows a whole
		''' number with thousands separators, so 1234 displays as 1,234.
		''' </summary>
		Public Property CreditItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
		''' <summary>
		''' Credit Line Price Exc VAT
		''' </summary>
		Public Property CreditLinePriceExcVATTextBox_Label As Label
		''' <summary>
		''' The exclusive, inclusive and VAT amount boxes share one setup: required, range
		''' -1,000,000,000,000 to 1,000,000,000,000, at most 13 characters, and format "c2", so 12.5
		''' shows as 12.50 with the culture's currency symbol.
		''' </summary>
		Public Property CreditLinePriceExcVATTextBox As MaskedNumericTextBox(Of Decimal)

		''' <summary>
		''' Credit Line Price Inc VAT
		''' </summary>
		Public Property CreditLinePriceIncVATTextBox_Label As Label
		''' <summary>
		''' Same settings as the Exc VAT box, so a credit total can also be negative.
		''' </summary>
		Public Property CreditLinePriceIncVATTextBox As MaskedNumericTextBox(Of Decimal)

		''' <summary>
		''' Credit Line Price VAT
		''' </summary>
		Public Property CreditLinePriceVATTextBox_Label As Label
		''' <summary>
		''' Same range and format as the other two line amounts.
		''' </summary>
		Public Property CreditLinePriceVATTextBox As MaskedNumericTextBox(Of Decimal)

		''' <summary>
		''' Product
		''' </summary>
		Public Property ProductFullNameTextBox_Label As Label
		''' <summary>
		''' Display-only product name, set to ReadOnly below.
		''' </summary>
		Public Property ProductFullNameTextBox As NonMaskedTextBox

		''' <summary>
		''' Rotation No
		''' </summary>
		Public Property RotationNoUnboundComboBox_Label As Label
		''' <summary>
		''' Rotation number choice, editable (Allow) and, unlike the credit type, not required.
		''' </summary>
		Public Property RotationNoUnboundComboBox As ComboBox

#End Region

#Region " Constructor "
		''' <summary>
		''' Creates a new instance
		''' </summary>
		Public Sub New(configuration As Configuration)

			' Set configuration
			_cfg = configuration

			' Header Objects
			Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
					.Font = StyleHelper.GetFont(14, False, False),
					.ForeColor = Color.White,
					.Caption = "Credit Line"}

			' Yellow and smaller than the white title, and given no caption here, so it starts
			' blank.
			Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
					.Font = StyleHelper.GetFont(12, False, False),
					.ForeColor = Color.Yellow}

			' The only main button with a Name, with no IsDataAction flag and with no security
			' group.
			Me.MainCancelButton = New Button With {.Name = "CancelButton",
					.Height = 29,
					.DefaultTabStop = False,
					.Caption = "&Close"}
			' Marked IsDataAction, like Delete and the ">>" selector button.
			Me.MainSaveButton = New Button With {.IsDataAction = True,
					.Height = 29,
					.DefaultTabStop = False,
					.Caption = "&Save"}
			' Save and Delete are in the "Sales" security group; Close is not.
			Me.MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
			Me.MainDeleteButton = New Button With {.IsDataAction = True,
					.Height = 29,
					.DefaultTabStop = False,
					.Caption = "&Delete"}
			Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"


			' ComboBoxes
			Me.CreditTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
				.Name = "CreditTypeIDComboBox",
				.IsRequired = True,
				.Height = 23
			}

			' Each data control gets a SecurityGroup and then a DesignPermissionType: Allow for
			' editable inputs and ReadOnly for display-only ones.
			Me.CreditTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
			Me.CreditTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			Me.CreditTypeIDComboBox_Label = New Label With {
				.Caption = "Credit Type: *"
			}

			' Caption labels get only the security group and no DesignPermissionType.
			Me.CreditTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"



			' NonMaskedTextBoxes
			Me.NotesTextBox = New NonMaskedTextBox With {
				.Name = "NotesTextBox",
				.IsMultiLine = True,
				.Height = 23,
				.MaxLength = 255
			}

			' Same pattern as the credit type combo: "Sales" group, editable.
			Me.NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			Me.NotesTextBox_Label = New Label With {
				.Caption = "Public Notes:"
			}

			' Public and private notes are built identically; only their names and captions
			' differ.
			Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
			' PrivateNotes
			Me.PrivateNotesTextBox = New NonMaskedTextBox With {
				.Name = "PrivateNotesTextBox",
				.IsMultiLine = True,
				.Height = 23,
				.MaxLength = 255
			}

			' Same "Sales" group and Allow permission as the public notes box.
			Me.PrivateNotesTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.PrivateNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			Me.PrivateNotesTextBox_Label = New Label With {
				.Caption = "Private Notes:"
			}

			' The private notes caption joins the "Sales" group like every other input label.
			Me.PrivateNotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
			' ClientID
			Me.ClientNameTextBox = New NonMaskedTextBox With {
				.Name = "ClientNameTextBox",
				.Height = 23
			}

			' Set to ReadOnly on the next line, unlike the notes boxes.
			Me.ClientNameTextBox.ControlPermissions.SecurityGroup = "Sales"
			' ReadOnly here, so the client name cannot be edited in this editor.
			Me.ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			Me.ClientNameTextBox_Label = New Label With {
				.Caption = "Client Name:"
			}

			Me.ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			' OrderDateTime
			Me.OrderDateTimeTextBox = New MaskedDateTimeTextBox(Of DateTime?) With {
				.Name = "OrderDateTimeTextBox",
				.Height = 23,
				.FormatString = "dd MMM yyyy HH:mm"
			}

			' Set to ReadOnly, so the order date is shown but not changed here.
			Me.OrderDateTimeTextBox.ControlPermissions.SecurityGroup = "Sales"
			Me.OrderDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			Me.OrderDateTimeTextBox_Label = New Label With {
				.Caption = "Order Date:"
			}

			' The order date caption joins the same "Sales" group as its text box.
			Me.OrderDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


			' The selector button needs IsDataAction because it changes which order line the
			' credit refers to.
			Me.SalesOrderLineIDSelector_Button = New Button With {
				.Caption = ">>",
				.IsDataAction = True
			}
			' The ">>" button is in the "Sales" group but has no DesignPermissionType of its own.
			Me.SalesOrderLineIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
			' Created with only a Name, so it keeps the control's default height instead of 23.
			Me.SalesOrderLineIDSelector = New NonMaskedTextBox With {.Name = "SalesOrderLineIDSelector"}
			Me.SalesOrderLineIDSelector.ControlPermissions.SecurityGroup = "Sales"
			' ReadOnly, so the only way to choose the order line is through the ">>" button.
			Me.SalesOrderLineIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			' The caption reads "Related Order Line No" although the text box is named
			' SalesOrderLineIDSelector.
			Me.SalesOrderLineIDSelector_Label = New Label With {.Caption = "Related Order Line No:"}
			' The selector caption joins the "Sales" group like the other labels.
			Me.SalesOrderLineIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"

			' DecimalTextBoxes
			' CreditItemPrice

			Me.CreditItemPriceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditItemPriceTextBox", .IsRequired = True,
	.MinValue = -1000000000000D,
	.MaxValue = 1000000000000D,
	.MaxLength = 13,
	.FormatString = "c4",
	.Height = 23}

			' The price range is symmetric around zero, so credit prices may be negative.
			Me.CreditItemPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
			' Allow, so the credit price stays editable.
			Me.CreditItemPriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			Me.CreditItemPriceTextBox_Label = New Label With {.Caption = "Credit Item Price: *"}

			' The price caption joins the "Sales" group.
			Me.CreditItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
			' CreditItemQty

			Me.CreditItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditItemQtyTextBox", .IsRequired = True,
	.MinValue = 0,
	.MaxValue = 100000000000D,
	.MaxLength = 28,
	.FormatString = "n0",
	.Height = 23
						}

			' MinValue 0 and MaxValue 100,000,000,000 make the quantity the only numeric field
			' that cannot go negative. Its MaxLength of 28 is wider than the 13 used by the price
			' boxes.
			Me.CreditItemQtyTextBox.ControlPermissions.SecurityGroup = "Sales"
			' Allow, so the quantity is edited directly.
			Me.CreditItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			Me.CreditItemQtyTextBox_Label = New Label With {.Caption = "Credit Item Qty: *"}

			' The quantity caption joins the "Sales" group.
			Me.CreditItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
			' CreditLinePriceExcVAT

			Me.CreditLinePriceExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditLinePriceExcVATTextBox", .IsRequired = True,
			.MinValue = -1000000000000D,
			.MaxValue = 1000000000000D,
			.MaxLength = 13,
			.FormatString = "c2",
			.Height = 23
								}

			' Allow, so the exclusive amount can be typed in directly rather than only shown.
			Me.CreditLinePriceExcVATTextBox.ControlPermissions.SecurityGroup = "Sales"
			' This Allow permission matches the other two line amount boxes.
			Me.CreditLinePriceExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			' The asterisk in the caption matches IsRequired on the exclusive amount box.
			Me.CreditLinePriceExcVATTextBox_Label = New Label With {.Caption = "Credit Line Price Exc VAT: *"}

			' The exclusive amount caption joins the "Sales" group.
			Me.CreditLinePriceExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
			' CreditLinePriceIncVAT

			Me.CreditLinePriceIncVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditLinePriceIncVATTextBox", .IsRequired = True,
			.MinValue = -1000000000000D,
			.MaxValue = 1000000000000D,
			.MaxLength = 13,
			.FormatString = "c2",
			.Height = 23
													   }

			' Editable like the exclusive amount box.
			Me.CreditLinePriceIncVATTextBox.ControlPermissions.SecurityGroup = "Sales"
			' Allow, so the inclusive amount can also be typed in.
			Me.CreditLinePriceIncVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			' The asterisk in the caption matches IsRequired on the inclusive amount box.
			Me.CreditLinePriceIncVATTextBox_Label = New Label With {.Caption = "Credit Line Price Inc VAT: *"}

			' The inclusive amount caption joins the "Sales" group.
			Me.CreditLinePriceIncVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
			' CreditLinePriceVAT

			Me.CreditLinePriceVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CreditLinePriceVATTextBox", .IsRequired = True,
			.MinValue = -1000000000000D,
			.MaxValue = 1000000000000D,
			.MaxLength = 13,
			.FormatString = "c2",
			.Height = 23
				}

			' The VAT amount is editable too, not display-only.
			Me.CreditLinePriceVATTextBox.ControlPermissions.SecurityGroup = "Sales"
			' Allow, like the other two line amounts.
			Me.CreditLinePriceVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			' The asterisk in the caption matches IsRequired on the VAT amount box.
			Me.CreditLinePriceVATTextBox_Label = New Label With {.Caption = "Credit Line Price VAT: *"}

			' The VAT amount caption joins the "Sales" group.
			Me.CreditLinePriceVATTextBox_Label.ControlPermissions.SecurityGroup = "Sales"


			' Product
			Me.ProductFullNameTextBox = New NonMaskedTextBox With {
				.Name = "ProductFullNameTextBox",
				.Height = 23
			}

			' Set to ReadOnly on the next line, like the client name and order date.
			Me.ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Sales"
			' ReadOnly, so the product name is display-only here.
			Me.ProductFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			' The product caption carries no asterisk, since the box is not required.
			Me.ProductFullNameTextBox_Label = New Label With {
				.Caption = "Product:"
			}

			' The product caption joins the "Sales" group.
			Me.ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

			' Rotation No
			Me.RotationNoUnboundComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
				.Name = "RotationNoUnboundComboBox",
				.Height = 23
			}

			' Unlike the credit type combo, this one is not IsRequired.
			Me.RotationNoUnboundComboBox.ControlPermissions.SecurityGroup = "Sales"
			' Allow, so the rotation number can be chosen.
			Me.RotationNoUnboundComboBox.ControlPermissions.DesignPermissionType = PermissionType.Allow
			' The rotation caption carries no asterisk because the combo is optional.
			Me.RotationNoUnboundComboBox_Label = New Label With {
				.Caption = "Rotation No:"
			}

			' The rotation label is the last caption placed in the "Sales" group.
			Me.RotationNoUnboundComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
		End Sub
#End Region

	End Class

End Namespace
