' Connects the stock-return list screen's grid, filter buttons and filter inputs to handler
' methods on the configuration's BusinessLogic, so all user actions end up in that one object. The
' constructor reads Fields and BusinessLogic through the config, so both must exist first;
' Configuration.Initialise creates them before the Controller. Initialise builds a Controller only
' when none exists, so each handler is subscribed once per configuration.
Imports CloudStreet.WinForms.Constants

Namespace PurchaseOrder_StockReturn.List
Public Class Controller

#Region " Constructor "

    ''' <summary>
    ''' Only subscribes handlers and keeps no reference to config; the event sources keep the
    ''' BusinessLogic handlers alive.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config

            ' Assign Event Handlers.

            ' Grid Events.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.ChildRowDoubleClick, AddressOf .BusinessLogic.Grid_ChildRowDoubleClick

            ' Button Events.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            ' Clear and Collapse/Expand each get their own handler, separate from the filter
            ' search path.
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

            ' Collapse Filter Events.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Combos.
            AddHandler .Fields.DeliveryLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryLocationIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any filter input calls the same FilterButton_Click as the Filter
            ' button, so keyboard and mouse searches follow one path.
            AddHandler .Fields.DeliveryLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            'General Selector.
            AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
            AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
            AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
            ' The text box and both date pickers also handle Leave, not just the change event, so
            ' each gets a second chance to act when focus moves away.
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.OrderFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.OrderFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_Leave
            AddHandler .Fields.OrderFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.OrderToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.OrderToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_Leave
            AddHandler .Fields.OrderToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

#End Region

End Class
End Namespace
