Imports CloudStreet.Util
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Screens

Namespace SalesOrder.List

    ''' <summary>
    ''' Binds every control event on the screen to its BusinessLogic handler. It is constructed once
    ''' per Configuration, so each handler is added only once.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Requires config.Fields and config.BusinessLogic to be created already, because each
        ''' AddressOf binds to the BusinessLogic instance that exists now.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' If config is Nothing, the first member access throws NullReferenceException and
            ' nothing is bound. If one control is Nothing, AddHandler throws at that line, leaving
            ' the earlier lines bound and the later ones unbound. Each event gets exactly one
            ' handler here, so the order of lines only decides where such a failure stops. Running
            ' this block twice on the same Configuration would add every handler a second time,
            ' and each event would then run its handler twice.
            With config
                ' control events
                AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click
                ' The generate button has its own handler, separate from the add button's handler
                ' above.
                AddHandler .Fields.AddSalesOrder_GenerateButton.Click, AddressOf .BusinessLogic.ADDSALESORDER_GENERATEBUTTON_Click
                ' No RemoveHandler pairs with these AddHandler calls, so each control keeps a
                ' reference to the BusinessLogic instance for as long as the control lives.
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                ' Grid button clicks and row double-clicks go to separate handlers.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                ' Both grid events go to the same BusinessLogic instance, so any state it keeps is
                ' shared between button clicks and double-clicks.
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                ' FilterButton_Click is also the target of every EnterKeyPressed binding below.
                ' Its parameters must therefore stay convertible to both the Click delegate and
                ' the EnterKeyPressed delegate, or those lines stop compiling.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clearing has its own handler, so it does not go through FilterButton_Click.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and expand are two separate buttons with two handlers, not one toggle.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' The sales order number box takes three bindings: TextChanged, Leave and
                ' EnterKeyPressed. The WooCommerce box and the four date pickers repeat the same
                ' pattern.
                AddHandler .Fields.SalesOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_TextChanged
                ' Text boxes and date pickers handle Leave as well as value changes.
                ' ClientPORefFilterTextBox and the client selector are bound for text changes
                ' only.
                AddHandler .Fields.SalesOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_Leave
                ' Enter in any filter control calls the same handler as the filter button, so
                ' filters can be applied from the keyboard. The check boxes have no Enter binding.
                ' They report through ToggleStateChanged only.
                AddHandler .Fields.SalesOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' This box gets the same three bindings as the sales order number box, each with
                ' its own handler except the shared Enter handler.
                AddHandler .Fields.WooCommerceNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.WooCommerceNoFilterTextBox_TextChanged
                AddHandler .Fields.WooCommerceNoFilterTextBox.Leave, AddressOf .BusinessLogic.WooCommerceNoFilterTextBox_Leave
                AddHandler .Fields.WooCommerceNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' This box has only two bindings, TextChanged and EnterKeyPressed.
                AddHandler .Fields.ClientPORefFilterTextBox.TextChanged, AddressOf .BusinessLogic.ClientPORefFilterTextBox_TextChanged
                AddHandler .Fields.ClientPORefFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Combo boxes report through SelectedValueChanged and EnterKeyPressed, and none of
                ' them binds Leave.
                AddHandler .Fields.FilterSaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSaleLocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterSaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The selector gets TextChanged and EnterKeyPressed, while its button gets a
                ' separate Click binding.
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                ' The client selector's button has its own Click handler, separate from the
                ' selector's text.
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                ' Enter is bound on the selector itself, not on its button.
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Date pickers report through ValueChanged rather than TextChanged.
                AddHandler .Fields.OrderFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.OrderFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderFromDateFilterDatePicker_Leave
                AddHandler .Fields.OrderFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The "to" picker has its own handlers, separate from the "from" picker above.
                AddHandler .Fields.OrderToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.OrderToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.OrderToDateFilterDatePicker_Leave
                AddHandler .Fields.OrderToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The combo boxes from here to PaymentMethodIDFilterComboBox each take one
                ' SelectedValueChanged handler of their own plus the shared Enter handler.
                AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SaleByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleByUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SaleByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterOrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterOrderStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterOrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.PaymentMethodIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentMethodIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.PaymentMethodIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The dispatch date pickers take the same ValueChanged, Leave and Enter trio as
                ' the order date pickers.
                AddHandler .Fields.DispatchFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DispatchFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DispatchFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DispatchFromDateFilterDatePicker_Leave
                AddHandler .Fields.DispatchFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DispatchToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DispatchToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.DispatchToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.DispatchToDateFilterDatePicker_Leave
                AddHandler .Fields.DispatchToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each check box gets one ToggleStateChanged handler of its own, with no Leave or
                ' Enter binding.
                AddHandler .Fields.IsTilburyDispatchFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTilburyDispatchFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsUnpaidFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUnpaidFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsNotFullyDispatchedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotFullyDispatchedFilterCheckBox_ToggleStateChanged
            End With

        End Sub


    End Class

End Namespace
