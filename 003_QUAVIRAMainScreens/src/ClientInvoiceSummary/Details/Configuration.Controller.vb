' Connects the screen's controls to their handlers when the screen is built. Each event raised by
' a control in `Fields` (tab changes, grid clicks, filter buttons and filter inputs) is subscribed
' to a method on `BusinessLogic`. Nothing is detached here. `Configuration.Initialise` builds a
' `Controller` only while none exists, so each subscription is made once per configuration.
' Pressing Enter in several filter inputs is routed to the same handler as the Filter button.
Namespace ClientInvoiceSummary.Details

	Public Class Controller

        ''' <summary>
        ''' `config.Fields` and `config.BusinessLogic` must already exist, because every
        ''' `AddHandler` reads them. `Initialise` creates both before it creates the controller.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
				'Tabs
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
				'Grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick
				'Filters
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                ' Enter in the client selector applies the filters exactly as clicking the Filter
                ' button does. The same holds for the combo box, the text box and both date
                ' pickers below.
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SaleByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SaleByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SalesOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_TextChanged
                ' Text and date filters get both a change handler and a `Leave` handler, so a
                ' separate step can run when focus leaves the control.
                AddHandler .Fields.SalesOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_Leave
                AddHandler .Fields.SalesOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StatementDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.StatementDateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.StatementDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.StatementDateFromFilterDatePicker_Leave
                AddHandler .Fields.StatementDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StatementDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.StatementDateToFilterDatePicker_ValueChanged
                AddHandler .Fields.StatementDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.StatementDateToFilterDatePicker_Leave
                AddHandler .Fields.StatementDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The three check boxes report changes through `ToggleStateChanged` and have no
                ' Enter-key route to filtering.
                AddHandler .Fields.IsWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWWAgencyFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsNotWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotWWAgencyFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsNotSentFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotSentFilterCheckBox_ToggleStateChanged
			End With
		End Sub

	End Class

End Namespace
