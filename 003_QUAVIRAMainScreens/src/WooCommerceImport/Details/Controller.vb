Namespace WooCommerceImport.Details

''' <summary>
''' Wires the screen's control events to their BusinessLogic handlers in the constructor, and
''' removes none. Configuration.Initialise creates Fields and BusinessLogic before this and builds
''' it only once per Configuration, so no handler is added twice.
''' </summary>
Public Class Controller

	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.ImportButton.Click, AddressOf .BusinessLogic.ImportButton_Click

			' Both grids forward their events to BusinessLogic; the event log grid forwards only
			' its button clicks and row double-clicks.
			AddHandler .Fields.WooCommerceImport_LogGrid.ButtonClick, AddressOf .BusinessLogic.WooCommerceImport_LogGrid_ButtonClick
			AddHandler .Fields.WooCommerceImport_LogGrid.GridChanged, AddressOf .BusinessLogic.WooCommerceImport_LogGrid_GridChanged
			AddHandler .Fields.WooCommerceImport_LogGrid.Leave, AddressOf .BusinessLogic.WooCommerceImport_LogGrid_Leave
			AddHandler .Fields.WooCommerceImport_LogGrid.RowClick, AddressOf .BusinessLogic.WooCommerceImport_LogGrid_RowClick
			AddHandler .Fields.WooCommerceImport_LogGrid.RowDoubleClick, AddressOf .BusinessLogic.WooCommerceImport_LogGrid_RowDoubleClick
			AddHandler .Fields.EventLog_WooCommerceGrid.ButtonClick, AddressOf .BusinessLogic.EventLog_WooCommerceGrid_ButtonClick
			AddHandler .Fields.EventLog_WooCommerceGrid.RowDoubleClick, AddressOf .BusinessLogic.EventLog_WooCommerceGrid_RowDoubleClick

			AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			' The text box and both date pickers report both their value changes and their Leave,
			' so BusinessLogic sees an edit as it happens and again when focus moves on.
			AddHandler .Fields.SalesOrderWooCommerceNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.SalesOrderWooCommerceNoFilterTextBox_TextChanged
			AddHandler .Fields.SalesOrderWooCommerceNoFilterTextBox.Leave, AddressOf .BusinessLogic.SalesOrderWooCommerceNoFilterTextBox_Leave
			' Pressing Enter in this box runs FilterButton_Click, the same handler as the Filter
			' button; both date pickers below do the same.
			AddHandler .Fields.SalesOrderWooCommerceNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
			AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
			AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
			AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
			AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' The check box has only a toggle handler, with no Leave or Enter key handler.
			AddHandler .Fields.IsCurrentErrorFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCurrentErrorFilterCheckBox_ToggleStateChanged

		End With
	End Sub

End Class

End Namespace
