Namespace Supplier.List

''' <summary>
''' Handlers are attached once, here in the constructor. A second Controller built on the same
''' config would attach every handler again, so each event would then run its handler twice. Both
''' config.Fields and config.BusinessLogic must be set before this runs, because the With block
''' dereferences them.
''' </summary>
Public Class Controller

	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.AddSupplierButton.Click, AddressOf .BusinessLogic.ADDSUPPLIERBUTTON_Click
			AddHandler .Fields.ExportToExcelButton.Click, AddressOf .BusinessLogic.ExportToExcelButton_Click

			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			' Switching tabs goes to BusinessLogic.TabChanged, which leaves the choice of what to
			' reload to that handler.
			AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

			' Filter Panel
			AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
			AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

			AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
			' Pressing Enter in the search box, or in either combo below, runs the same
			' FilterButton_Click handler as the Filter button. The check box has only a toggle
			' handler and no Enter binding.
			AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.SupplierTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SupplierTypeIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.SupplierTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
			AddHandler .Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

		End With
	End Sub

End Class

End Namespace
