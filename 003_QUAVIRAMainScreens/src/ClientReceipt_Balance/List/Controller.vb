Namespace ClientReceipt_Balance.List
	''' <summary>
	''' Wires each control event to its BusinessLogic handler. Needs Fields and BusinessLogic built
	''' first; Initialise creates one Controller, so each handler is attached once.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Runs once per Configuration, from Initialise, after Fields and BusinessLogic exist. Each
		''' AddHandler adds a subscription, so a second Controller built on the same Fields would
		''' make every handler run twice.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
				AddHandler .Fields.CalcBalanceButton.Click, AddressOf .BusinessLogic.CalcBalanceButton_Click
				AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
				' Both grid button clicks and row double-clicks are routed to BusinessLogic.
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				' Text and selection changes go to one handler per filter.
				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterDirectDebitScheduleTypeIDFilterComboBox_SelectedValueChanged
				' The two date pickers each get a ValueChanged handler here and a separate Leave
				' handler below.
				AddHandler .Fields.LastUnallocatedInvoiceDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastUnallocatedInvoiceDateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.LastUnallocatedInvoiceDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastUnallocatedInvoiceDateToFilterDatePicker_ValueChanged
				AddHandler .Fields.LastSaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LastSaleLocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.LastUnallocatedInvoiceDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastUnallocatedInvoiceDateFromFilterDatePicker_Leave
				AddHandler .Fields.LastUnallocatedInvoiceDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.LastUnallocatedInvoiceDateToFilterDatePicker_Leave
				' Pressing Enter in any text, combo or date filter runs the same handler as the
				' Filter button. This applies the filters without a click; the check boxes have no
				' Enter binding.
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterDirectDebitScheduleTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.LastUnallocatedInvoiceDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.LastUnallocatedInvoiceDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.LastSaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
			End With
		End Sub

	End Class
End Namespace
