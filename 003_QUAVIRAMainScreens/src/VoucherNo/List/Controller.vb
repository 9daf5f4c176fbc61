Namespace VoucherNo.List

''' <summary>
''' Wires screen control events to BusinessLogic handlers, once, in its constructor; the
''' Configuration must already hold Fields and BusinessLogic, and no handler is removed here.
''' </summary>
Public Class Controller

	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
			AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
			' Enter in the client selector and in both voucher number boxes runs the Filter
			' button's handler, so pressing Enter filters exactly as a click does.
			AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.VoucherNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.VoucherNoFilterTextBox_TextChanged
			' Only the voucher number box handles Leave as well; DataBinder.Filters_IsValid checks
			' the range of this same box.
			AddHandler .Fields.VoucherNoFilterTextBox.Leave, AddressOf .BusinessLogic.VoucherNoFilterTextBox_Leave
			AddHandler .Fields.VoucherNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.WooCommerceVoucherNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.WooCommerceVoucherNoFilterTextBox_TextChanged
			AddHandler .Fields.WooCommerceVoucherNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' The two check-box filters have no Enter handler; only their ToggleStateChanged
			' handlers react to them.
			AddHandler .Fields.HasValueRemainingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasValueRemainingFilterCheckBox_ToggleStateChanged

			AddHandler .Fields.IsDispatchedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDispatchedFilterCheckBox_ToggleStateChanged

		End With
	End Sub

End Class

End Namespace
