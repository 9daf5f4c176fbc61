Namespace SupplierInvoice_Balance.List

''' <summary>
''' Wires the Fields controls' events to BusinessLogic handlers and keeps no state of its own. It
''' reads both members through config, so Configuration must create them first. The filter controls
''' that raise EnterKeyPressed send it to FilterButton_Click, so Enter there acts like clicking
''' Filter.
''' </summary>
Public Class Controller

	Public Sub New(config As Configuration)
		With config

			' Grid button clicks and row double-clicks both go to BusinessLogic.
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			' The search box reports every text change, and Enter runs the filter.
			AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
			AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.SupplierTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.SupplierTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' Each date picker has separate handlers for a value change and for losing focus, plus
			' Enter to run the filter.
			AddHandler .Fields.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastUnallocatedPurchaseOrderDateFromFilterDatePicker_ValueChanged
			AddHandler .Fields.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.LastUnallocatedPurchaseOrderDateFromFilterDatePicker_Leave
			AddHandler .Fields.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.LastUnallocatedPurchaseOrderDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastUnallocatedPurchaseOrderDateToFilterDatePicker_ValueChanged
			AddHandler .Fields.LastUnallocatedPurchaseOrderDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.LastUnallocatedPurchaseOrderDateToFilterDatePicker_Leave
			AddHandler .Fields.LastUnallocatedPurchaseOrderDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' The active check box has only a toggle handler, with no Enter handler.
			AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

		End With
	End Sub

End Class

End Namespace
