Namespace Stock_Movement.List
  ''' <summary>
  ''' Wires the list screen's controls to handler methods on the configuration's BusinessLogic; it
  ''' keeps no state of its own and does all its work in the constructor.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' config.Fields and config.BusinessLogic must already be set when this runs, since both are
    ''' dereferenced here. Each delegate is bound to the BusinessLogic instance present at this
    ''' moment, so replacing that instance later leaves the controls calling the old one. Running
    ''' the constructor twice on the same fields would subscribe every handler a second time.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      AddHandler config.Fields.ExportReportButton.Click, AddressOf config.BusinessLogic.ExportReportButton_Click
      ' Button clicks inside the grid and double-clicks on a row go to two different handlers.
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
      ' The Filter, Clear, Collapse and Expand buttons each map to one handler; the Collapse and
      ' Expand buttons sit in different columns of the view.
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      ' The picker buttons beside the product and client selectors get their own click handlers.
      ' These are separate from the TextChanged handlers on the selectors' text further down.
      AddHandler config.Fields.ProductIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ProductIDFilterSelector_Button_Click
      AddHandler config.Fields.ClientIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ClientIDFilterSelector_Button_Click
      ' Each filter control reports its value change to its own BusinessLogic handler, so a new
      ' filter needs both a field and a matching handler here.
      AddHandler config.Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.StockLocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StockLocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ProductIDFilterSelector_TextChanged
      AddHandler config.Fields.MovementTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.MovementTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.DateFromFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.DateFromFilterDatePicker_ValueChanged
      AddHandler config.Fields.DateToFilterDatePicker.ValueChanged, AddressOf config.BusinessLogic.DateToFilterDatePicker_ValueChanged
      AddHandler config.Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf config.BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
      AddHandler config.Fields.IsOurStockFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsOurStockFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsCurrentFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsCurrentFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.ClientIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ClientIDFilterSelector_TextChanged
      AddHandler config.Fields.AddedByUIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.AddedByUIDFilterComboBox_SelectedValueChanged
      ' The two date pickers and the purchase order box also report losing focus, on top of their
      ' value or text change handlers above.
      AddHandler config.Fields.DateFromFilterDatePicker.Leave, AddressOf config.BusinessLogic.DateFromFilterDatePicker_Leave
      AddHandler config.Fields.DateToFilterDatePicker.Leave, AddressOf config.BusinessLogic.DateToFilterDatePicker_Leave
      AddHandler config.Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf config.BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
      ' Pressing Enter in any of these filter controls runs the same FilterButton_Click handler as
      ' the Filter button, so that method must accept the EnterKeyPressed arguments as well as a
      ' Click's. The two check boxes are not wired this way.
      AddHandler config.Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.StockLocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.MovementTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.AddedByUIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
