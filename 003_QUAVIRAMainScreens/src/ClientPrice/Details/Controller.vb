' Connects the screen's controls to BusinessLogic. The constructor attaches a handler to each
' event of the tabs, the ClientPrice buttons and grid, the filter panel buttons and every filter
' control, and the class keeps no state of its own. The Configuration passed in must already hold
' Fields and BusinessLogic, since both are read here. Configuration builds those first and creates
' at most one Controller, so each handler is attached once. Pressing Enter in any filter text box,
' selector or combo box calls the same FilterButton_Click as the Filter button.
Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Main

Namespace ClientPrice.Details
Public Class Controller

  ''' <summary>
  ''' Handlers are bound to the BusinessLogic instance that config holds when this runs.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)

    With config
      ' Tab switches go to TabChanged; Configuration.Refresh reloads grids only for the
      ' ClientPrice tab.
      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

      AddHandler .Fields.ClientPriceSaveButton.Click, AddressOf .BusinessLogic.ClientPriceSaveButton_Click
      ' The ClientPrice cancel button goes to the general CancelButton_Click, not to a handler
      ' named for ClientPrice.
      AddHandler .Fields.ClientPriceCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.AddClientPriceButton.Click, AddressOf .BusinessLogic.ADDCLIENTPRICEBUTTON_Click
      AddHandler .Fields.AddSalesOrder_GenerateButton.Click, AddressOf .BusinessLogic.ADDSALESORDER_GENERATEBUTTON_Click
      AddHandler .Fields.ExportClientPrice_ClientReportButton.Click, AddressOf .BusinessLogic.ExportClientPrice_ClientReportButton_Click
      AddHandler .Fields.ExportClientPrice_InternalReportButton.Click, AddressOf .BusinessLogic.ExportClientPrice_InternalReportButton_Click

      ' Grid events each go to their own handler: cell button clicks, grid changes, focus leaving
      ' the grid and row clicks.
      AddHandler .Fields.ClientPriceGrid.ButtonClick, AddressOf .BusinessLogic.ClientPriceGrid_ButtonClick
      AddHandler .Fields.ClientPriceGrid.GridChanged, AddressOf .BusinessLogic.ClientPriceGrid_GridChanged
      AddHandler .Fields.ClientPriceGrid.Leave, AddressOf .BusinessLogic.ClientPriceGrid_Leave
      AddHandler .Fields.ClientPriceGrid.RowClick, AddressOf .BusinessLogic.ClientPriceGrid_RowClick

      ' The filter panel buttons run the filter, clear it, and collapse or expand the panel.
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      ' Configuration.SetContentPanelVisibility disables the collapse button while no content is
      ' showing, so this handler only receives clicks while content is visible.
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      ' Each text box, selector and combo box gets a change handler and also an EnterKeyPressed
      ' link to FilterButton_Click, so Enter runs the filter straight from that field.
      AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' Each selector also has a separate button whose click goes to its own handler, alongside
      ' the TextChanged and Enter handlers.
      AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
      AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
      AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.ClientPriceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceGroupIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ClientPriceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
      AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
      AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' Check boxes report ToggleStateChanged only; none of them is linked to FilterButton_Click.
      AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged
      ' IsAgencyOrVindies and IsNotAgencyAndNotVindies are separate check boxes with their own
      ' handlers, next to IsAgency and IsVindies.
      AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged
      ' The product type, category and sub-category combo boxes each have their own
      ' SelectedValueChanged handler and each run the filter on Enter.
      AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
      AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
      AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
      AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.MinProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_TextChanged
      ' The strength boxes also handle Leave, in addition to TextChanged and Enter.
      AddHandler .Fields.MinProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_Leave
      AddHandler .Fields.MinProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.MaxProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_TextChanged
      AddHandler .Fields.MaxProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_Leave
      AddHandler .Fields.MaxProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' The account manager combo box follows the same pattern as the other combo boxes: a
      ' value-change handler plus Enter to run the filter.
      AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    End With

  End Sub
End Class
End Namespace
