Namespace StockTake.List
  ''' <summary>
  ''' Connects the screen's controls to their handlers: the constructor subscribes events on the
  ''' controls in config.Fields to methods on config.BusinessLogic, so every handler lives in
  ''' BusinessLogic and this class keeps no state. Both config.Fields and config.BusinessLogic must
  ''' already exist when it is built, or the first AddHandler throws. Each construction adds another
  ''' set of subscriptions, so building a second Controller on the same configuration makes every
  ''' handler run twice.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.AddStockTakeButton.Click, AddressOf config.BusinessLogic.ADDSTOCKTAKEBUTTON_Click
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      AddHandler config.Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.DateFromFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.DateFromFilterDatePicker_ValueChanged
      AddHandler config.Fields.DateToFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.DateToFilterDatePicker_ValueChanged
      AddHandler config.Fields.IsUnconfirmedFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsUnconfirmedFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.DateFromFilterDatePicker.Leave, AddressOf config.BusinessLogic.DateFromFilterDatePicker_Leave
      AddHandler config.Fields.DateToFilterDatePicker.Leave, AddressOf config.BusinessLogic.DateToFilterDatePicker_Leave
      ' Pressing Enter in the location combo or in either date picker runs the same handler as the
      ' Filter button; the unconfirmed check box has no Enter binding.
      AddHandler config.Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
