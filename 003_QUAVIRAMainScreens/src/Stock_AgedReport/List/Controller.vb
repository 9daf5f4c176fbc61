Namespace Stock_AgedReport.List
  ''' <summary>
  ''' Subscribes the aged-stock list screen's control events to BusinessLogic handlers and keeps no
  ''' state. Configuration.Initialise builds it after Fields and BusinessLogic exist, and its
  ''' Nothing guard creates it only once per configuration.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      ' On this screen the grid has only two subscribed events, ButtonClick and RowDoubleClick. It
      ' has no row-click, leave or change handlers.
      AddHandler config.Fields.ExportReportButton.Click, AddressOf config.BusinessLogic.ExportReportButton_Click
      AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
      AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick
      ' Filter, Clear, Collapse and Expand each map to a dedicated handler. Collapse and Expand
      ' switch between the two filter panel columns built by the view.
      AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
      AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
      AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click
      ' The product selector's lookup button and its text changes go to separate handlers.
      AddHandler config.Fields.ProductIDFilterSelector_Button.Click, AddressOf config.BusinessLogic.ProductIDFilterSelector_Button_Click
      ' Each combo box filter reports SelectedValueChanged to its own handler, so a change in one
      ' filter is handled independently of the others.
      AddHandler config.Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductIDFilterSelector.TextChanged, AddressOf config.BusinessLogic.ProductIDFilterSelector_TextChanged
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler config.Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
      ' Each of the six attribute check boxes reports ToggleStateChanged to its own handler. None
      ' of them is wired to Enter.
      AddHandler config.Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
      AddHandler config.Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
      ' Enter in any of the five combo box or selector filters runs FilterButton_Click, the same
      ' handler as the Filter button.
      AddHandler config.Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      AddHandler config.Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
    End Sub

  End Class
End Namespace
