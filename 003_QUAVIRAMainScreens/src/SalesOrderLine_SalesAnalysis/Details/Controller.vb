' Connects the controls of a sales-analysis details screen to their handlers, so that user actions
' reach the business logic. The constructor takes a Configuration that supplies both sides. Its
' Fields object holds the tabs, the grid, the export buttons and the filter-panel controls, and
' its BusinessLogic object holds the matching handler methods. Control flows one way, from a
' control event straight into a BusinessLogic method. The controller has no state of its own and
' keeps no reference to the configuration once construction ends. Fields and BusinessLogic must
' both already exist when the controller is created, because every subscription dereferences them.
Imports CloudStreet.WinForms.Layout

Namespace SalesOrderLine_SalesAnalysis.Details
	''' <summary>
	''' The class has no fields and no members besides the constructor, so creating an instance
	''' matters only for the wiring it does; the instance itself does not have to be kept once it is
	''' built.
	''' </summary>
	Public Class Controller
    ''' <summary>
    ''' AddHandler appends a delegate without looking for existing ones. Constructing a second
    ''' Controller with the same configuration would therefore make every handler run twice per
    ''' event. Nothing here removes the handlers, so they stay attached for as long as the controls
    ''' that raise the events are alive.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      With config
        ' The tab, export and grid events are wired first. None of them shares a handler with the
        ' filter panel.
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.ExportSalesAnalysisButton.Click, AddressOf .BusinessLogic.ExportSalesAnalysisButton_Click
        ' This line is written as config.BusinessLogic instead of using the With shorthand, but
        ' both forms resolve to the same object, so it behaves like the lines around it.
        AddHandler .Fields.ExportEmailListButton.Click, AddressOf config.BusinessLogic.ExportEmailListButton_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

        ' FilterButton_Click is also the handler for every EnterKeyPressed subscription below.
        ' Pressing Enter in any filter input that has one therefore has the same effect as
        ' clicking the filter button.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        ' The date pickers get a Leave handler as well as ValueChanged, so BusinessLogic is called
        ' both on each value change and when focus moves off the picker. The strength text boxes
        ' further down use the same three-event pattern.
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' The free-text search box reaches its handler on every text change, not only when the
        ' filter runs. Enter calls the filter handler directly.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The client, product and supplier selectors each pair a text input with a separate
        ' _Button control. The button's Click handler is distinct from the TextChanged handler, so
        ' typing and using the button reach BusinessLogic through different methods.
        AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
        AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
        AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Each combo-box filter subscribes to SelectedValueChanged plus EnterKeyPressed, and this
        ' pair repeats for every combo box in the list.
        AddHandler .Fields.ClientPriceGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientPriceGroupIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ClientPriceGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterSaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterSaleLocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterSaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DispatchLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DispatchLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Check-box filters subscribe only to ToggleStateChanged. None of them is given an
        ' EnterKeyPressed handler, so Enter on a check box does not reach the filter handler
        ' through this wiring.
        AddHandler .Fields.IsTilburyDispatchFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTilburyDispatchFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.ClientTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ClientTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DeliveryMethodIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryMethodIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DeliveryMethodIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
        AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
        AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductSubCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductSubCategoryIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductSubCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Six product-attribute check boxes follow, each with its own toggle handler and none
        ' sharing a method.
        AddHandler .Fields.IsOrganicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsOrganicFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsBiodynamicFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsBiodynamicFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsFineWineFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsFineWineFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsSparklingFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSparklingFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsVegetarianFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVegetarianFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsVeganFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVeganFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.ProductTagIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductTagIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProductTagIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.RegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RegionIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.RegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProducerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProducerIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProducerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
        AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
        AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' These four check boxes each get their own handler. Any interplay between them, such as
        ' whether IsAgencyOrVindies and IsNotAgencyAndNotVindies may both be ticked, is left to
        ' BusinessLogic, because this wiring only forwards the events.
        AddHandler .Fields.IsAgencyFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsVindiesFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsAgencyOrVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAgencyOrVindiesFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsNotAgencyAndNotVindiesFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotAgencyAndNotVindiesFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.VarietyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VarietyIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.VarietyIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ColourIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ColourIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ColourIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The minimum and maximum strength boxes use TextChanged, Leave and EnterKeyPressed.
        ' Nothing in this wiring compares the two values with each other.
        AddHandler .Fields.MinProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_TextChanged
        AddHandler .Fields.MinProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MinProductStrengthFilterTextBox_Leave
        AddHandler .Fields.MinProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.MaxProductStrengthFilterTextBox.TextChanged, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_TextChanged
        AddHandler .Fields.MaxProductStrengthFilterTextBox.Leave, AddressOf .BusinessLogic.MaxProductStrengthFilterTextBox_Leave
        AddHandler .Fields.MaxProductStrengthFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' The order status, account manager, sale-by and payment method combos follow the same
        ' SelectedValueChanged and EnterKeyPressed pair as the earlier combo boxes.
        AddHandler .Fields.FilterOrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterOrderStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterOrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AccountManagerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AccountManagerUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AccountManagerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SaleByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleByUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.SaleByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.PaymentMethodIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentMethodIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.PaymentMethodIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Like the other check boxes, the last three attach only ToggleStateChanged. At this level
        ' IsDeliveryFilterCheckBox and IsNotDeliveryFilterCheckBox are handled independently, each
        ' by its own method.
        AddHandler .Fields.IsNotDeliveryFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotDeliveryFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsDeliveryFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsDeliveryFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsCreditFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCreditFilterCheckBox_ToggleStateChanged
      End With
    End Sub
  End Class
End Namespace
