Imports CloudStreet.WinForms.Interfaces
Imports BaseForm = CloudStreet.WinForms.BaseForm
Namespace Product.Details
    Partial Public Class Fields : Implements IFields


#Region " Vars "

        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property AppScreenID() As System.Nullable(Of Integer)
        Public Property Tabs() As CloudStreet.WinForms.Layout.Tabs.TabStrip
        Public Property MainTab() As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ProductNotesTab() As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property AdditionalDetailsTab() As CloudStreet.WinForms.Layout.Tabs.Tab


        Public Property ProductItemCostTab() As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property MainSaveButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Movement_LocationStockTab() As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ProductNotesSaveButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ProductNotesCancelButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AdditionalDetailsSaveButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AdditionalDetailsCancelButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property DeleteButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AddProductButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AddCopyProductButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property CalcAvgCostButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewProductPriceRetailButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewProductPriceTradeButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewProductPriceBondedButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewSupplierPriceButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditProductPrice_RetailButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditProductPrice_TradeButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditProductPrice_BondedButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_EditSupplierPriceButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewClientPriceButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ProductNotes_EditProducerButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property AdditionalDetails_OpenButton() As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property BondedProductPriceID() As System.Nullable(Of Integer)
        Public Property HasMultipleSupplierPrice() As System.Nullable(Of Boolean)
        Public Property ProductFullName() As String

        Public Property ProductID() As System.Nullable(Of Integer)
        Public Property RetailProductPriceID() As System.Nullable(Of Integer)
        Public Property SupplierPriceID() As System.Nullable(Of Integer)
        Public Property TotalStockQty() As System.Nullable(Of Decimal)
        Public Property TradeProductPriceID() As System.Nullable(Of Integer)
        Public Property NewProductID() As System.Nullable(Of Integer)
        Public Property IsProductCategoryReq() As System.Nullable(Of Boolean)
        Public Property IsStrengthReq() As System.Nullable(Of Boolean)
        Public Property IsVolumeReq() As System.Nullable(Of Boolean)

        Public Property BondedPriceTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BondedPriceTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ClientPriceCountTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientPriceCountTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ColourIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ColourIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DutyItemPriceTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DutyItemPriceTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ExciseCodeTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ExciseCodeTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsActiveCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsActiveCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ItemCostPriceTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ItemCostPriceTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ItemDeliveryCostTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ItemDeliveryCostTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property ProducerIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProducerIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductCodeTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductCodeTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductNameTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductNameTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductNoTextTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductNoTextTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductStrengthTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductStrengthTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ProductTypeIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductTypeIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductVolumeTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductVolumeTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ProductWeightTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductWeightTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property RegionIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RegionIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property RetailPriceTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RetailPriceTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property RRPTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RRPTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SupplierItemPriceTextTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SupplierItemPriceTextTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property TradePriceTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TradePriceTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property VATTypeIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property VATTypeIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property VintageTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property VintageTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ProductCategoryIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductCategoryIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property ProductSubCategoryIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductSubCategoryIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property IsAgencyCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsAgencyCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsBiodynamicCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsBiodynamicCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsFineWineCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsFineWineCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsOrganicCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsOrganicCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsPendingCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsPendingCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsSparklingCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsSparklingCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVeganCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsVeganCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVegetarianCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsVegetarianCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsVindiesCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsVindiesCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsWebAlwaysCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsWebAlwaysCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsWebBondedCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsWebBondedCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsWebDutyPaidCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsWebDutyPaidCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsWebIfStockCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsWebIfStockCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property LongTastingNoteTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property LongTastingNoteTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProducerShortNotesTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProducerShortNotesTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ShortTastingNoteTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ShortTastingNoteTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property Age120DaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Age120DaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property Age30DaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Age30DaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property Age365DaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Age365DaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property Age60DaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Age60DaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property Age90DaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Age90DaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property AgeOlderDaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property AgeOlderDaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property AllowSplitCaseTransferCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property AllowSplitCaseTransferCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property BarCodeCaseNoTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BarCodeCaseNoTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property BarCodeNoTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BarCodeNoTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CanBeBottledCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CanBeBottledCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property DeliveryLeadTimeDaysTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryLeadTimeDaysTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property LastUpdatedTextTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property LastUpdatedTextTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductURLTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ProductURLTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ProductTagItemGrid() As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property ProductVarietyGrid() As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property Movement_LocationStockGrid() As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property ProductItemCostGrid() As CloudStreet.WinForms.Controls.Grids.Grid


#End Region


    End Class
End Namespace
