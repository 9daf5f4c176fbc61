' Connects each control of a product-list details screen to a handler method on a business-logic
' object, so the controls themselves carry no behaviour. A Configuration supplies both sides: its
' Fields member exposes the controls and its BusinessLogic member exposes the handlers. The
' Controller keeps no state of its own. Once the constructor has run, each event goes straight
' from the control to the BusinessLogic instance that was present at wiring time. Fields and
' BusinessLogic therefore have to be fully built before a Controller is created.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.TextBoxes

Namespace ProductList.Details
    ''' <summary>
    ''' Holds no fields and does all its work in the constructor. The handlers point at
    ''' BusinessLogic rather than at this object, so an instance can be dropped after creation
    ''' without unhooking anything.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' AddHandler adds a delegate rather than replacing one, so building a second Controller on
        ''' the same Configuration makes every handler run twice per event. If Fields, BusinessLogic
        ''' or any referenced control is Nothing, the constructor stops with a
        ''' NullReferenceException at that line, and the handlers wired before it stay attached.
        ''' </summary>
        Sub New(ByVal config As Configuration)

            ' Every .Fields and .BusinessLogic below is read from this one Configuration. Each
            ' delegate captures the BusinessLogic instance as it stands here, so assigning a new
            ' BusinessLogic later does not redirect handlers that are already bound.
            With config

#Region " Tabs "
                ' Tab switches go through a single handler for the whole tab control, kept apart
                ' from the grid and filter wiring below.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
#End Region

#Region " Grids "
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                ' Handler names here must match BusinessLogic members exactly. A renamed or
                ' missing member is a compile error, not a runtime failure.
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' The add, export and clear buttons each get a dedicated handler, with no shared
                ' routing between them.
                AddHandler .Fields.AddProductButton.Click, AddressOf .BusinessLogic.ADDPRODUCTBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                AddHandler .Fields.ExportLabelReportButton.Click, AddressOf .BusinessLogic.ExportLabelReportButton_Click
                AddHandler .Fields.DBUserProduct_ClearButton.Click, AddressOf .BusinessLogic.DBUserProduct_ClearButton_Click
                ' The grid raises five events: button cells, data changes, focus loss, and single
                ' and double row clicks. Each goes to its own handler, so the order in which they
                ' fire is decided by the grid control, not here.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
#End Region

#Region " Filters "
                ' These panel buttons apply, clear, collapse and expand the filters.
                ' FilterButton_Click is also the target of every EnterKeyPressed binding below, so
                ' pressing Enter in a filter field does the same as clicking Filter.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Most filter inputs follow one pattern: a change event reports the new value to
                ' its own handler, and EnterKeyPressed runs the filter. Changing a value alone
                ' therefore calls only the per-field handler, and whether that reruns the search
                ' is left to BusinessLogic.
                AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
                AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Check boxes get only ToggleStateChanged and no Enter binding, so toggling one
                ' never reaches FilterButton_Click through this wiring.
                AddHandler .Fields.IsUserProductFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsUserProductFilterCheckBox_ToggleStateChanged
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
                AddHandler .Fields.SearchRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SearchRegionIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.SearchRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The supplier selector is a text field paired with a separate button. Typing,
                ' clicking the button and pressing Enter each go to a different handler.
                AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
                AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
                AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ProductVarietyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductVarietyIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProductVarietyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Vintage and the two strength text boxes also wire Leave, so BusinessLogic can
                ' act when focus moves away as well as on every edit through TextChanged.
                AddHandler .Fields.VintageFilterTextBox.TextChanged, AddressOf .BusinessLogic.VintageFilterTextBox_TextChanged
                AddHandler .Fields.VintageFilterTextBox.Leave, AddressOf .BusinessLogic.VintageFilterTextBox_Leave
                AddHandler .Fields.VintageFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.MinProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_TextChanged
                AddHandler .Fields.MinProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_Leave
                AddHandler .Fields.MinProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.MaxProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_TextChanged
                AddHandler .Fields.MaxProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_Leave
                AddHandler .Fields.MaxProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ExciseCodeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExciseCodeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ExciseCodeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The added-date picker reports edits through ValueChanged and uses the same Leave
                ' and Enter pairing as the free-text filters.
                AddHandler .Fields.AddedDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.AddedDateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.AddedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.AddedDateFromFilterDatePicker_Leave
                AddHandler .Fields.AddedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The web and status flags below follow the check-box pattern above, with one
                ' ToggleStateChanged handler each and no Enter binding.
                AddHandler .Fields.IsPendingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsPendingFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWebAlwaysFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebAlwaysFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWebIfStockFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebIfStockFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWebBondedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebBondedFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsWebDutyPaidFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWebDutyPaidFilterCheckBox_ToggleStateChanged
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
#End Region
            End With

        End Sub

    End Class
End Namespace
