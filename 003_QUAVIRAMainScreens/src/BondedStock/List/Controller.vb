Imports QUAVIRA.Common.Interfaces
Imports QUAVIRA.Common.BO
Imports QUAVIRA.Common.Structures

Imports CloudStreet.WinForms.Constants

Namespace BondedStock.List


    ''' <summary>
    ''' Hooks field events to BusinessLogic handlers. Nothing here removes them, so building a
    ''' second Controller over the same fields would run each handler twice. Configuration builds it
    ''' only when none exists.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic in place first, since every handler is read
        ''' from them here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' With evaluates config once, but each AddressOf .BusinessLogic.X binds the delegate
            ' to whatever BusinessLogic instance the property returns at this moment. Replacing
            ' config.BusinessLogic later leaves every control still calling the old instance. If a
            ' control in Fields is Nothing, AddHandler throws and the handlers wired above it stay
            ' attached.
            With config
                ' Export Report
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                'Grid
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

                ' Filter Panel Buttons
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear, collapse and expand each have their own handler, separate from the filter
                ' button.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and expand are two separate buttons with separate handlers rather than
                ' one toggle. AddressOf is checked at compile time, so renaming or removing any
                ' BusinessLogic handler named in this block stops the project from building
                ' instead of failing at run time.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                ' Both panel buttons must already exist in Fields when this runs, or the
                ' constructor throws partway through with only some handlers attached.
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' DBSearchTextFilterTextBox
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                ' Enter in a text, combo or selector filter runs the same handler as the filter
                ' button, so it applies the filters. Check boxes have no Enter handler and react
                ' only to toggle changes.
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' LocationIDFilterComboBox
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                ' FilterButton_Click is attached to the filter button's Click and to every
                ' EnterKeyPressed in this block, so its parameter list must stay convertible to
                ' each of those event delegates. A signature change reaches all of them at once.
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ProductIDFilterSelector
                AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
                ' Selectors hook both their text changes and the click of their own button.
                AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
                ' Enter is hooked on the selector itself, not on ProductIDFilterSelector_Button,
                ' whose Click goes to its own handler two lines up.
                AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ProductTypeIDFilterComboBox
                AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
                ' Each combo keeps its own SelectedValueChanged handler but shares
                ' FilterButton_Click for Enter, so a selection and an Enter press on the same
                ' combo reach two different BusinessLogic methods.
                AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ProductCategoryIDFilterComboBox
                AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
                ' Type, category and subcategory are wired independently; this block sets up no
                ' dependency between one combo's value and another's.
                AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ProductSubCategoryIDFilterComboBox
                AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
                ' The subcategory combo follows the same two-handler pattern. Adding a new combo
                ' filter means copying both lines, or Enter in that combo will not run
                ' FilterButton_Click.
                AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' IsOrganicFilterCheckBox
                AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged

                ' IsBiodynamicFilterCheckBox
                AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged

                ' IsFineWineFilterCheckBox
                AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged

                ' IsSparklingFilterCheckBox
                AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged

                ' IsVegetarianFilterCheckBox
                AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged

                ' IsVeganFilterCheckBox
                AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged

                ' ProducerIDFilterComboBox
                AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' FilterRegionIDFilterComboBox
                AddHandler .Fields.FilterRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterRegionIDFilterComboBox_SelectedValueChanged
                ' The region and variety fields carry a Filter prefix in their names, and each
                ' name here must match the Fields and BusinessLogic members exactly.
                AddHandler .Fields.FilterRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' ColourIDFilterComboBox
                AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
                ' Every EnterKeyPressed line adds another subscription to the same handler, so a
                ' duplicated line here would run FilterButton_Click twice per Enter press on that
                ' control.
                AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' SupplierIDFilterSelector
                AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
                ' The supplier selector mirrors the product selector: text changes and its button
                ' click go to separate handlers named after the selector.
                AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
                ' Enter on the supplier selector applies the filters just as it does on the
                ' product selector.
                AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' IsAgencyFilterCheckBox
                AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged

                ' IsVindiesFilterCheckBox
                AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged

                ' IsAgencyOrVindiesFilterCheckBox
                AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged

                ' IsNotAgencyAndNotVindiesFilterCheckBox
                AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged

                ' FilterVarietyIDFilterComboBox
                AddHandler .Fields.FilterVarietyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterVarietyIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterVarietyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' VintageFilterTextBox
                AddHandler .Fields.VintageFilterTextBox.TextChanged, AddressOf .BusinessLogic.VintageFilterTextBox_TextChanged
                ' Vintage and purchase order text boxes also handle Leave, apart from TextChanged.
                AddHandler .Fields.VintageFilterTextBox.Leave, AddressOf .BusinessLogic.VintageFilterTextBox_Leave
                ' Leave and EnterKeyPressed are separate subscriptions, so code in
                ' FilterButton_Click cannot rely on VintageFilterTextBox_Leave having run before
                ' it.
                AddHandler .Fields.VintageFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' PurchaseOrderNoFilterTextBox
                AddHandler .Fields.PurchaseOrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_TextChanged
                ' As with vintage, three events on one box reach three handlers. Two of them are
                ' specific to this field, and one is shared with every filter that handles Enter.
                AddHandler .Fields.PurchaseOrderNoFilterTextBox.Leave, AddressOf .BusinessLogic.PurchaseOrderNoFilterTextBox_Leave
                AddHandler .Fields.PurchaseOrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' IsNonZeroStockFilterCheckBox
                AddHandler .Fields.IsNonZeroStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNonZeroStockFilterCheckBox_ToggleStateChanged
            End With
        End Sub

    End Class

End Namespace
