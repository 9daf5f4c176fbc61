Namespace SupplierInvoice.List

''' <summary>
''' Each control event is attached to a method on the configuration's BusinessLogic. The class keeps
''' no state, so routing lives only in these AddHandler calls. The handlers stay attached for as
''' long as the controls and BusinessLogic live.
''' </summary>
Public Class Controller

	''' <summary>
	''' Every line reads config.Fields and config.BusinessLogic, so both must already exist when
	''' this runs. Building a second Controller on the same configuration would attach each handler
	''' a second time.
	''' </summary>
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.AddSupplierInvoiceButton.Click, AddressOf .BusinessLogic.ADDSUPPLIERINVOICEBUTTON_Click
			AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

			' The grid has two handlers: its button clicks, and row double-clicks routed to
			' Grid_RowDoubleClick.
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
			' Pressing Enter in the search box runs the same handler as the Filter button. The
			' supplier, currency and date controls below repeat this, so Enter in any filter
			' applies them all.
			AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
			' The selector's button has its own handler, separate from the typed-text change
			' handler above it.
			AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
			AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
			' Each date picker gets a Leave handler as well as ValueChanged. BusinessLogic can
			' therefore react both when the value changes and when focus moves off the picker.
			AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
			AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
			AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
			AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

		End With
	End Sub

End Class

End Namespace
