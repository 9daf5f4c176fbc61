' Connects each button, grid, selector, combo box, text box and check box event on the Total Stock
' list screen to its handler in BusinessLogic. All the wiring happens once, in the constructor,
' and Controller keeps no state of its own. The constructor needs config.Fields and
' config.BusinessLogic to exist already, and it never removes the handlers it adds. Enter pressed
' in the search box, a selector, a combo box or the vintage box goes to FilterButton_Click, so it
' applies the filters just like the filter button. The check boxes react only to toggling.
Imports QUAVIRA.Common.DB.Select

Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Events

Imports CloudStreet.Structures.DB
Imports CloudStreet.Windows.Forms

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.Constants.Entities
Imports QUAVIRA.Common.Constants.Search
Imports QUAVIRA.Common.DB
Imports QUAVIRA.Common.Objects
Imports QUAVIRA.Common.Security
Imports QUAVIRA.Common.Structures

Imports QUAVIRA.Main
Imports QUAVIRA.Main.Business.Access
Imports QUAVIRA.Main.Business.Logic
Imports QUAVIRA.Main.CacheManager
Imports QUAVIRA.Main.Security
Imports QUAVIRA.Main.Structures
Imports QUAVIRA.Main.UserSettings

Namespace Stock_Total.List

''' <summary>
''' Has no members besides the constructor.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Must run after Fields and BusinessLogic are built on config, because AddressOf reads
    ''' .BusinessLogic at the moment each handler is attached.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config
            ' Buttons
            AddHandler .Fields.AddPurchaseOrderButton.Click, AddressOf .BusinessLogic.ADDPURCHASEORDERBUTTON_Click
            AddHandler .Fields.RefreshCurrentStockButton.Click, AddressOf .BusinessLogic.RefreshCurrentStockButton_Click

            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            ' Button clicks inside grid cells have their own handler, separate from row
            ' double-clicks.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            ' Doubleclick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            ' Filter Panel Button Bar
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            ' Clear and Filter are separate handlers. Clearing does not share the apply path.
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

            ' Collapse and expand each have their own handler rather than one toggle.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
            ' Enter in the free-text search applies the filters exactly as the filter button does.
            AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FilterSupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.FilterSupplierIDFilterSelector_TextChanged
            ' Each selector has two handlers: one for edits to its text and one for its button.
            AddHandler .Fields.FilterSupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.FilterSupplierIDFilterSelector_Button_Click
            AddHandler .Fields.FilterSupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Combo boxes react to changes in the selected value, not to text edits.
            AddHandler .Fields.FilterSupplierQuoteIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSupplierQuoteIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterSupplierQuoteIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' Check boxes get no Enter routing, so toggling one calls only its own handler.
            AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The product selector follows the same text, button and Enter pattern as the supplier
            ' selector.
            AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
            AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
            AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.VintageFilterTextBox.TextChanged, AddressOf .BusinessLogic.VintageFilterTextBox_TextChanged
            ' The vintage box also has a Leave handler, so leaving the field triggers handling in
            ' addition to each text change.
            AddHandler .Fields.VintageFilterTextBox.Leave, AddressOf .BusinessLogic.VintageFilterTextBox_Leave
            AddHandler .Fields.VintageFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The three duty-paid stock check boxes are wired separately, each to its own toggle
            ' handler.
            AddHandler .Fields.IsDutyPaidStockRequiredFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDutyPaidStockRequiredFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.HasDutyPaidStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasDutyPaidStockFilterCheckBox_ToggleStateChanged

            AddHandler .Fields.IsRecentLowDutyPaidStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRecentLowDutyPaidStockFilterCheckBox_ToggleStateChanged

            ' The active flag is the last filter wired. Its handler follows the same toggle
            ' pattern.
            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

        End With

    End Sub

End Class

End Namespace
