Imports CloudStreet.WinForms.Base

Namespace Movement_RetailStock.Details
''' <summary>
''' Controller has no fields of its own. All its work is done in the constructor, which connects
''' events on the controls reached through config.Fields to methods on config.BusinessLogic. User
''' actions on this screen reach the logic only through these bindings.
''' </summary>
Public Class Controller

#Region " Constructors "

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built, and Configuration.Initialise
    ''' creates both before this. Handlers are added here and never removed, so keeping one
    ''' Controller per Configuration keeps each handler attached exactly once.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        ' Each AddressOf builds a delegate bound to whatever object .BusinessLogic returns at that
        ' moment. If config.BusinessLogic were replaced later, these handlers would stay on the
        ' earlier instance.
        With config
            'hook up the events
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            ' The two export buttons go to separate handlers, one for the plain report and one for
            ' the categorised report, and each is bound only to its Click.
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            AddHandler .Fields.ExportCategorisedReportButton.Click, AddressOf .BusinessLogic.ExportCategorisedReportButton_Click
            ' Button clicks and row double-clicks are wired only for the plain grid. The
            ' categorised grid has no handlers here.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' A row double-click takes a different handler from ButtonClick, so pressing a button
            ' inside the grid and double-clicking a row follow separate paths.
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            ' FilterButton_Click is also the target of every EnterKeyPressed binding below. Its
            ' parameters must stay compatible with Click and with each of those events, or those
            ' AddHandler lines stop compiling.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            ' Clearing filters has its own handler, and no Enter key binding leads to it.
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            ' Collapse and expand are two separate buttons with separate handlers rather than one
            ' toggle, so both must stay wired for the panel to open and close.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            ' The free-text search reports every edit through TextChanged. Its Enter binding comes
            ' just after the comment below.
            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            ' Pressing Enter in any text, combo or selector filter runs the same handler as the
            ' Filter button, so keyboard entry and clicking filter alike. Checkboxes get no Enter
            ' binding.
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Each combo filter follows one pattern: SelectedValueChanged goes to its own handler,
            ' then EnterKeyPressed goes to FilterButton_Click. A new combo filter needs both lines
            ' to behave like the others.
            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Category and subcategory combos are wired independently of each other and of product
            ' type. Any link between their values would have to come from their handlers, since
            ' none is made here.
            AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' TextChanged on the product selector goes to its own handler, apart from the lookup
            ' button's Click below.
            AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
            ' Selectors report typed text and lookup-button clicks separately. Both must stay
            ' wired for either way of choosing a value to reach BusinessLogic.
            AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
            AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Each attribute checkbox has its own handler, and none of them triggers filtering on
            ' Enter.
            AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.SearchRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SearchRegionIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.SearchRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The supplier selector repeats the product selector's three bindings: TextChanged,
            ' the lookup button's Click, and EnterKeyPressed to FilterButton_Click.
            AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
            AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
            AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The four agency and vindies checkboxes each go to their own handler. Nothing here
            ' stops contradictory combinations being ticked, so any rule between them rests with
            ' those handlers.
            AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged
            ' Tag, variety and colour combos use the same two-binding pattern as the earlier
            ' combos.
            AddHandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProductVarietyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductVarietyIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductVarietyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' Vintage TextChanged fires on each keystroke, so its handler sees partial input, such
            ' as the first two digits of a year, before the Leave handler runs.
            AddHandler .Fields.VintageFilterTextBox.TextChanged, AddressOf .BusinessLogic.VintageFilterTextBox_TextChanged
            ' The vintage and strength boxes handle both TextChanged and Leave, so their handlers
            ' run on each edit and again when focus leaves the box.
            AddHandler .Fields.VintageFilterTextBox.Leave, AddressOf .BusinessLogic.VintageFilterTextBox_Leave
            AddHandler .Fields.VintageFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The minimum strength box gets the same TextChanged, Leave and Enter bindings as the
            ' vintage box.
            AddHandler .Fields.MinProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_TextChanged
            AddHandler .Fields.MinProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_Leave
            AddHandler .Fields.MinProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The maximum strength box is wired separately from the minimum. No check that the
            ' minimum does not exceed the maximum is made in this wiring.
            AddHandler .Fields.MaxProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_TextChanged
            AddHandler .Fields.MaxProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_Leave
            AddHandler .Fields.MaxProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' IsActive and HasStock, like the other checkboxes, react only to ToggleStateChanged
            ' and have no Enter binding.
            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.HasStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasStockFilterCheckBox_ToggleStateChanged
        End With
    End Sub

#End Region

End Class
End Namespace
