Namespace SalesOrderLine_SalesAnalysis.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region "PanelFilter"
    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
#End Region

    ' DBPanel => [if applicable] Screen DataBase Controls 

    Public Property AppScreenID As Integer?

    ' Summary Screen Components 

    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property SalesAnalysis_EmailAddressTab As CloudStreet.WinForms.Layout.Tabs.Tab

    '	ActionsPanel - Action buttons 

    Public Property ExportSalesAnalysisButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ExportEmailListButton As CloudStreet.WinForms.Controls.Buttons.Button

    ' FilterPanel => Filtering options for the GridView on this screen  

    Public Property DateFromFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateFromFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property DateToFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateToFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label


    Public Property ClientIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ClientPriceGroupIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientPriceGroupIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property FilterSaleLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FilterSaleLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property DispatchLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property DispatchLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsTilburyDispatchFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsTilburyDispatchFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ClientTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ClientTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property DeliveryMethodIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property DeliveryMethodIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ProductID As Integer?
    Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductSubCategoryIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductSubCategoryIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsOrganicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsOrganicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsBiodynamicFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsBiodynamicFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsFineWineFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsFineWineFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsSparklingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsSparklingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsVegetarianFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVegetarianFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsVeganFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVeganFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProductTagIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProductTagIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property RegionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property RegionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property SupplierIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SupplierID As Integer?
    Public Property SupplierIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SupplierIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsAgencyFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsAgencyFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsAgencyOrVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsAgencyOrVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsNotAgencyAndNotVindiesFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsNotAgencyAndNotVindiesFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label


    Public Property StockTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property StockTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property VarietyIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property VarietyIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ColourIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ColourIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property MinProductStrengthFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MinProductStrengthFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property MaxProductStrengthFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property MaxProductStrengthFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property FilterOrderStatusIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property FilterOrderStatusIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property AccountManagerUIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property AccountManagerUIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property SaleByUIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property SaleByUIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property PaymentMethodIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PaymentMethodIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsNotDeliveryFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

End Class
End Namespace
