Namespace Stock_Discontinuation.List
  ''' <summary>
  ''' Subscribes BusinessLogic methods to control events in its constructor and keeps no state of
  ''' its own. Configuration creates it once, after Fields and BusinessLogic. A second instance
  ''' would subscribe every handler again, so each event would run twice.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' AddressOf binds each handler to the BusinessLogic instance config holds at this moment.
    ''' config.Fields and config.BusinessLogic must both be non-null here, or the first member
    ''' access throws NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      ' Grid change and row-click events go to BusinessLogic; the grid's Leave event is wired
      ' further down.
      AddHandler config.Fields.Grid.GridChanged, AddressOf config.BusinessLogic.Grid_GridChanged
      AddHandler config.Fields.Grid.RowClick, AddressOf config.BusinessLogic.Grid_RowClick
      ' The filter panel's Filter, Clear, Collapse and Expand buttons.
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      ' The supplier filter has two handlers: its button's Click here and the selector's
      ' TextChanged further down.
      AddHandler config.Fields.SupplierIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.SupplierIDFilterSelector_Button_Click
      ' Each filter reports edits through its control's own event: TextChanged for text boxes and
      ' the supplier selector, SelectedValueChanged for combo boxes, and ToggleStateChanged for
      ' check boxes.
      AddHandler config.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf config.BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      AddHandler config.Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsWWBottlingFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsWWBottlingFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.FilterRegionIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.FilterRegionIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.SupplierIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.SupplierIDFilterSelector_TextChanged
      AddHandler config.Fields.ProductVarietyIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductVarietyIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.VintageFilterTextBox.TextChanged, AddressOf config.BusinessLogic.VintageFilterTextBox_TextChanged
      ' Vintage is the only filter with a Leave handler in addition to its change handler.
      AddHandler config.Fields.VintageFilterTextBox.Leave, AddressOf config.BusinessLogic.VintageFilterTextBox_Leave
      AddHandler config.Fields.GridSaveButton.Click, AddressOf config.BusinessLogic.GridSaveButton_Click
      AddHandler config.Fields.GridCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
      ' Focus leaving the grid is handled separately from its change and row-click events.
      AddHandler config.Fields.Grid.Leave, AddressOf config.BusinessLogic.Grid_Leave
      ' Pressing Enter in any text box, combo box or the supplier selector runs the same handler
      ' as the Filter button; the check boxes have no Enter binding.
      AddHandler config.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterRegionIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductVarietyIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.VintageFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
