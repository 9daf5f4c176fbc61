Namespace PurchaseOrder.Details
Partial Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields

  Public Property TotalIncCreditExcVATTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
  Public Property TotalVolumeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property TotalVolumeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
  Public Property TotalWeightTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property TotalWeightTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
  Public Property PurchaseOrderLineGrid As CloudStreet.WinForms.Controls.Grids.Grid
  Public Property DeliveryOrderLineGrid As CloudStreet.WinForms.Controls.Grids.Grid
  Public Property PurchaseOrderLine_DeliveryGrid As CloudStreet.WinForms.Controls.Grids.Grid
  Public Property PurchaseOrderCreditLineGrid As CloudStreet.WinForms.Controls.Grids.Grid
  Public Property SupplierInvoiceReconciliationGrid As CloudStreet.WinForms.Controls.Grids.Grid

End Class
End Namespace
