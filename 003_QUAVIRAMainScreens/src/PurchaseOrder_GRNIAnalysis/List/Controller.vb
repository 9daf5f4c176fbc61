Namespace PurchaseOrder_GRNIAnalysis.List
  ''' <summary>
  ''' Wires control events to BusinessLogic. Enter in any filter control runs the same handler as
  ''' the Filter button.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Each AddHandler call adds one more subscription, so building a second Controller on the same
    ''' Configuration would run every handler twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)
      ' Every control in Fields must already be created, because attaching a handler to an event
      ' on Nothing throws a NullReferenceException.
      Dim Fields As Fields = config.Fields
      ' Handlers bind to the BusinessLogic instance present now. Replacing that instance later
      ' does not rebind them.
      AddHandler Fields.ExportReportButton.Click, AddressOf config.BusinessLogic.ExportReportButton_Click
      ' Grid button clicks and row double-clicks go to separate BusinessLogic handlers.
      AddHandler Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
      AddHandler Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

      ' The supplier selector's text edits and its separate button are handled apart.
      AddHandler Fields.SupplierIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.SupplierIDFilterSelector_TextChanged
      AddHandler Fields.SupplierIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.SupplierIDFilterSelector_Button_Click
      AddHandler Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler Fields.CurrencyIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.CurrencyIDFilterComboBox_SelectedValueChanged
      AddHandler Fields.CurrencyIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      ' The order-from date picker is wired to both ValueChanged and Leave, so one edit followed
      ' by leaving the control reaches BusinessLogic twice.
      AddHandler Fields.OrderFromDateFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.OrderFromDateFilterDatePicker_ValueChanged

			AddHandler Fields.OrderFromDateFilterDatePicker.Leave, AddressOf config.BusinessLogic.OrderFromDateFilterDatePicker_Leave
      AddHandler Fields.OrderFromDateFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
