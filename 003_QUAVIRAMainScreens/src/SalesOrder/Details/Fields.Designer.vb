Namespace SalesOrder.Details
    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Public Property PrevScheduledDispatchDate As Date?

#Region " Controls "

        Public Property BondedPickListRefTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BondedPickListRefTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientBalanceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientBalanceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property ClientPORefTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientPORefTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CreditExcVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CreditExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property CreditIncVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property CreditVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property DefaultDiscPercentTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DefaultDiscPercentTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryExcVatTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryExcVatTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryIncVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryIncVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property DeliveryLocationNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryLocationNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property DeliveryVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property GoodsExcVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property GoodsExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property GoodsIncVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property GoodsVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property GoodsVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property InvoiceDateTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property InvoiceDateTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property InvoiceDueDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property InvoiceDueDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property MagicNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MagicNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NetTotalExcVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NetTotalExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property NetTotalIncVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property NetTotalVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property OrderDateTimeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OrderDateTimeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
        Public Property OrderStatusNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OrderStatusNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property PaymentMethodNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property PaymentMethodNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SaleByUserInitialsTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleByUserInitialsTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SaleLocationNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleLocationNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SalesOrderNoTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SalesOrderNoTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SellingClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SellingClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SellingClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property SellingClientID As Integer?
        Public Property StockTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property StockTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property TotalBatchQtyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalBatchQtyTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalCaseEquivalentsTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalCaseEquivalentsTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalDiscAmtTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalDiscAmtTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalDiscPercentTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalDiscPercentTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalExcVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalIncVATTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalIncVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalItemQtyTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalItemQtyTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalReceiptAmtTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalReceiptAmtTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalVolumeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalVolumeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TotalWeightTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TotalWeightTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property WooCommerceNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property WooCommerceNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientID As Integer?
        Public Property DispatchLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DispatchLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property InvoiceAddressIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property InvoiceAddressIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OrderContactIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OrderContactIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property WooCommerceErrorMessageTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property WooCommerceErrorMessageTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property AccountManagerUserDisplayNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property AccountManagerUserDisplayNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CalcDeliveryCostTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

#End Region

    End Class
End Namespace
