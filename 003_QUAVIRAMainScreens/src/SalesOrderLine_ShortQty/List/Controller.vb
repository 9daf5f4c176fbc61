Namespace SalesOrderLine_ShortQty.List
  ''' <summary>
  ''' Has no fields or methods besides the constructor; once built, the wiring lives entirely in the
  ''' event subscriptions on the controls, so an instance does not need to be kept for the handlers
  ''' to keep firing.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Routes every interactive control in config.Fields to its handler on config.BusinessLogic.
    ''' AddHandler adds a new subscription each time it runs, so constructing a second Controller on
    ''' the same configuration would make each handler fire twice per event. The handlers must
    ''' already exist on BusinessLogic with signatures the events can bind to.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      ' Toolbar and grid events: grid button clicks and row double-clicks go to separate handlers.
      AddHandler config.Fields.ExportReportButton.Click, AddressOf config.BusinessLogic.ExportReportButton_Click
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
      ' Filter panel buttons: apply filter, clear, and the collapse and expand buttons.
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      ' The client, product and supplier selectors are each wired twice: the button's Click here
      ' and the selector's TextChanged below. Picks made through the button and text typed into
      ' the selector therefore reach different handlers.
      AddHandler config.Fields.ClientIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ClientIDFilterSelector_Button_Click
      AddHandler config.Fields.ProductIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ProductIDFilterSelector_Button_Click
      AddHandler config.Fields.SupplierIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.SupplierIDFilterSelector_Button_Click
      ' Combo boxes report through SelectedValueChanged, and each filter control has its own
      ' change handler.
      AddHandler config.Fields.FilterOrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.FilterOrderStatusIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ClientIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ClientIDFilterSelector_TextChanged
      AddHandler config.Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ProductIDFilterSelector_TextChanged
      AddHandler config.Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.SupplierIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.SupplierIDFilterSelector_TextChanged
      ' Each date picker gets both ValueChanged and, further down, Leave, so one handler runs as
      ' the value changes and another when focus leaves the picker.
      AddHandler config.Fields.OrderDateFromFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.OrderDateFromFilterDatePicker_ValueChanged
      AddHandler config.Fields.OrderDateToFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.OrderDateToFilterDatePicker_ValueChanged
      AddHandler config.Fields.DispatchDateFromFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.DispatchDateFromFilterDatePicker_ValueChanged
      AddHandler config.Fields.DispatchDateToFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.DispatchDateToFilterDatePicker_ValueChanged
      AddHandler config.Fields.OrderDateFromFilterDatePicker.Leave, AddressOf config.BusinessLogic.OrderDateFromFilterDatePicker_Leave
      AddHandler config.Fields.OrderDateToFilterDatePicker.Leave, AddressOf config.BusinessLogic.OrderDateToFilterDatePicker_Leave
      AddHandler config.Fields.DispatchDateFromFilterDatePicker.Leave, AddressOf config.BusinessLogic.DispatchDateFromFilterDatePicker_Leave
      AddHandler config.Fields.DispatchDateToFilterDatePicker.Leave, AddressOf config.BusinessLogic.DispatchDateToFilterDatePicker_Leave
      ' Pressing Enter in any of the thirteen filter controls runs the same FilterButton_Click as
      ' the filter button itself. FilterButton_Click's signature must therefore stay bindable to
      ' both Click and EnterKeyPressed. A filter control added to the panel needs its own line
      ' here to get this behaviour.
      AddHandler config.Fields.FilterOrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.OrderDateFromFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.OrderDateToFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.DispatchDateFromFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.DispatchDateToFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
