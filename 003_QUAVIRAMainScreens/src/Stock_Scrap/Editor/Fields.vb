' Builds the controls and holds the values for the stock-scrap editor. The constructor creates the
' header labels, the save and close buttons, and a labelled text box for each field. It places the
' save button and every field control and its label in the "Stock Control" security group. The
' depot, product and stock location boxes are read-only, while reason and quantity are editable
' and required. The nullable ID properties have no control; DataBinder fills them from the loaded
' row and passes them to the save procedure.
Imports CloudStreet.WinForms


Namespace Stock_Scrap.Editor
	Public Class Fields
		Implements Interfaces.IFields

		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' These header labels implement IFields so the shared form framework can reach them by
		''' interface.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 293

		Public Property MainSaveButton As Controls.Buttons.Button
		Public Property MainCancelButton As Controls.Buttons.Button

		''' <summary>
		''' Keys of the loaded current-stock row, set by DataBinder.RefreshControls. Main_Save sends
		''' all but CurrentStockID to the scrap procedure and then replaces CurrentStockID with the
		''' procedure's return value.
		''' </summary>
		Public Property ClientID As Integer? = Nothing
		Public Property CurrentStockID As Integer? = Nothing
		Public Property ProductID As Integer? = Nothing
		Public Property StockLocationID As Integer? = Nothing
		Public Property StockTypeID As Integer? = Nothing

		Public Property LocationNameTextBox_Label As Controls.Labels.Label
		Public Property LocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property NotesTextBox_Label As Controls.Labels.Label
		Public Property NotesTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property ProductFullNameTextBox_Label As Controls.Labels.Label
		Public Property ProductFullNameTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property StockLocationNameTextBox_Label As Controls.Labels.Label
		Public Property StockLocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property StockQtyTextBox_Label As Controls.Labels.Label
		Public Property StockQtyTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' Define the fields
			HeaderPanelTitleLabel = New Controls.Labels.Label With {
				.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
				.ForeColor = Color.White,
				.Caption = "Scrap Stock"
			}

			' No caption is set here, unlike the title label.
			HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
				.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
				.ForeColor = Color.Yellow
			}


			' Only the save button is flagged IsDataAction and placed in the security group; the
			' close button gets neither. Both are left out of the default tab order.
			MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
			MainSaveButton = New Controls.Buttons.Button With {.Height = 29, .Caption = "&Save", .IsDataAction = True, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

			LocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
				.Name = "LocationNameTextBox",
				.Height = 23
			}
			LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
			' The three name boxes use the read-only permission type because their values come
			' from the loaded row. The reason and quantity boxes use VisibleEnabled instead.
			LocationNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.VisibleEnabledReadOnly
			LocationNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Depot:"}
			LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
			' The reason is required, multi-line and limited to 500 characters. The asterisk in
			' its label matches IsRequired, as it does for the quantity.
			NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
				.Name = "NotesTextBox",
				.IsRequired = True,
				.MaxLength = 500,
				.IsMultiLine = True,
				.Height = 23
			}
			NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
			NotesTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.VisibleEnabled
			NotesTextBox_Label = New Controls.Labels.Label With {.Caption = "Reason: *"}
			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
			ProductFullNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
				.Name = "ProductFullNameTextBox",
				.Height = 23
			}
			ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
			ProductFullNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.VisibleEnabledReadOnly
			ProductFullNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Product:"}
			ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
			StockLocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
				.Name = "StockLocationNameTextBox",
				.Height = 23
			}
			StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
			StockLocationNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.VisibleEnabledReadOnly
			StockLocationNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Stock Location:"}
			StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
			' The minimum of 0 is what Main_PreSave checks against. The "n0" format shows a whole
			' number, and the maximum is 100,000,000,000.
			StockQtyTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
				.Name = "StockQtyTextBox",
				.IsRequired = True,
				.MinValue = 0,
				.MaxValue = 100000000000D,
				.MaxLength = 28,
				.FormatString = "n0",
				.Height = 23
			}
			StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
			' This is one of only two boxes the user can edit, together with the reason.
			StockQtyTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.VisibleEnabled
			StockQtyTextBox_Label = New Controls.Labels.Label With {.Caption = "Qty to Scrap: *"}
			StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
		End Sub


	End Class
End Namespace
