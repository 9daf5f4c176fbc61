Namespace Stock_Manage.List
  ''' <summary>
  ''' Holds no state. Its constructor attaches each field event to the matching BusinessLogic
  ''' handler.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built, which Configuration.Initialise
    ''' does before creating the Controller. Handlers are never removed here, so a second Controller
    ''' over the same fields would attach each handler twice, and every event would then run it
    ''' twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      ' The three header buttons and the grid's ButtonClick each go to their own handler.
      AddHandler config.Fields.AddStock_AddButton.Click, AddressOf config.BusinessLogic.ADDSTOCK_ADDBUTTON_Click
      AddHandler config.Fields.RefreshCurrentStockButton.Click, AddressOf config.BusinessLogic.RefreshCurrentStockButton_Click
      AddHandler config.Fields.ExportReportButton.Click, AddressOf config.BusinessLogic.ExportReportButton_Click
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      ' Filter, Clear, Collapse and Expand each have one handler. FilterButton_Click is also
      ' reached from the Enter key hookups further down.
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      ' The product selector has two paths: its button's Click here, and the selector's own
      ' TextChanged further down.
      AddHandler config.Fields.ProductIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ProductIDFilterSelector_Button_Click
      ' Each value change on the search box and on each of the six combos raises its own handler.
      AddHandler config.Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf config.BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      AddHandler config.Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.StockLocationIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.StockLocationIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
      ' Each attribute checkbox's ToggleStateChanged goes to its own handler. IsActive is wired
      ' separately, after the product selector.
      AddHandler config.Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.ProductIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ProductIDFilterSelector_TextChanged
      AddHandler config.Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
      ' Enter in the search box, any of the six combos or the product selector runs
      ' FilterButton_Click, the same handler as the Filter button. No checkbox has an Enter
      ' hookup.
      AddHandler config.Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.StockLocationIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
