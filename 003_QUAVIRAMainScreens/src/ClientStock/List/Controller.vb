Namespace ClientStock.List
''' <summary>
''' Wires every field event to its BusinessLogic handler. Fields and BusinessLogic must already
''' exist; Initialise builds them first and creates this once.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Each AddHandler binds to the BusinessLogic instance held by config at this moment, so later
    ''' replacing config.Fields or config.BusinessLogic leaves these handlers on the old objects.
    ''' Nothing here removes them, so building a second Controller on the same config would make
    ''' every event run its handler twice. Every event below receives exactly one handler from this
    ''' constructor, so the order of these lines does not change behaviour.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            ' The refresh and export toolbar buttons each have a handler of their own and, unlike
            ' the filter inputs, are not tied to FilterButton_Click.
            AddHandler .Fields.RefreshClientStockButton.Click, AddressOf .BusinessLogic.RefreshClientStockButton_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            ' Button cells in the grid all route through one handler.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            ' The four filter panel buttons. Filter shares its handler with every Enter key press
            ' below.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            ' Clear, Collapse and Expand get separate handlers, so clearing the filter inputs is
            ' kept apart from applying them.
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Typing in the search box goes to its own TextChanged handler, while pressing Enter
            ' goes to the shared Filter handler on the next line.
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            ' Enter in any text box, combo box or selector runs the same handler as the Filter
            ' button. New filter inputs should follow this pattern.
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' A combo box sends its selection change to a handler for that field, and Enter
            ' applies the filter through the shared handler.
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Selectors handle typed text and their lookup button separately; Enter still applies
            ' the filter.
            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            ' The lookup button belongs to a separate field named with a _Button suffix, so its
            ' Click is wired on that field and not on the selector.
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The product selector is wired the same way as the client selector: TextChanged, its
            ' separate button field's Click, and Enter.
            AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
            AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
            AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The type, category and subcategory combo boxes each have their own selection
            ' handler. Any link between these three levels is not made here.
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Checkboxes react only to toggling and have no Enter key handler.
            AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
            ' Each flag checkbox is wired to a handler for that checkbox alone.
            AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged

            ' The producer, region, variety and colour combo boxes repeat the combo pattern: one
            ' selection handler each, plus Enter for the shared Filter handler.
            AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterRegionIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterVarietyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterVarietyIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterVarietyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Colour follows the same two-handler combo pattern as variety.
            AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The sales order box has three handlers: TextChanged, Leave and the shared Enter
            ' handler.
            AddHandler .Fields.SalesOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_TextChanged
            ' Order number boxes also handle Leave, in addition to text change and Enter.
            AddHandler .Fields.SalesOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.SalesOrderNoFilterTextBox_Leave
            AddHandler .Fields.SalesOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The purchase order box mirrors the sales order box, with TextChanged, Leave and
            ' Enter wired the same way.
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
            AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Each flag and its negated counterpart has its own handler. Any interplay between the
            ' pair is handled in BusinessLogic, not here.
            AddHandler .Fields.IsWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWWAgencyFilterCheckBox_ToggleStateChanged
            ' The negated checkbox is a separate field with a separate handler, so toggling one
            ' box raises only that box's event here.
            AddHandler .Fields.IsNotWWAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotWWAgencyFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsWooCommerceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWooCommerceFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsNotWooCommerceFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotWooCommerceFilterCheckBox_ToggleStateChanged
            ' The non-zero stock flag has no negated partner, unlike the agency and online shop
            ' pairs above.
            AddHandler .Fields.IsNonZeroStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNonZeroStockFilterCheckBox_ToggleStateChanged
        End With
    End Sub
End Class
End Namespace
