Namespace StockTarget.List

''' <summary>
''' Wires the stock-target list screen's buttons, grid and filter inputs to handlers on
''' config.BusinessLogic. The class keeps no state of its own, so its whole effect is the set of
''' subscriptions made in the constructor.
''' </summary>
Public Class Controller

	''' <summary>
	''' The config must already hold both Fields and BusinessLogic, because every AddHandler below
	''' reads one control from Fields and one handler from BusinessLogic. Building a second
	''' Controller on the same config would subscribe every handler again, and each event would then
	''' run its handler twice.
	''' </summary>
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.AddStockTargetButton.Click, AddressOf .BusinessLogic.ADDSTOCKTARGETBUTTON_Click
			AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
			AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click

			' The grid routes five distinct events to five separate handlers. Leave fires when
			' focus moves off the grid, which is separate from the row click and double-click
			' handlers.
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
			AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
			AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
			' Pressing Enter in any filter input is routed to FilterButton_Click, the same handler
			' as the Filter button, so Enter applies the filter exactly as a click would.
			AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.DefaultStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultStockLocationIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.DefaultStockLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			' A product selector is a text input plus a separate button. Each part has its own
			' handler, and Enter on the text part still goes to FilterButton_Click.
			AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
			AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
			AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
			AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
			AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

		End With
	End Sub

End Class

End Namespace
