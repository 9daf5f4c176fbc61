' Custom form logic for a purchase order editor, reading and writing form fields through the
' Configuration passed to the constructor. PostInitialise prefills the form from a supplier quote
' when the spawn parameters ask for generated items and that quote is bonded. The stock type
' handler keeps the generate-items and in-bond checkboxes in line with the chosen stock type.
' Main_Save validates, then either generates the order from the quote or saves a plain header,
' stores the returned ID in the fields, and recalculates totals for generated orders. Every method
' returns an ICustomMethodResult and stops at the first failing step with an error or validation
' result.
Namespace PurchaseOrder.Editor
Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods
  Private _cfg As Configuration
  ''' <summary>
  ''' The config must be non-null, since every method dereferences its Fields.
  ''' </summary>
  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub


  ''' <summary>
  ''' Returns success without touching the form when no quote is requested or the quote is not
  ''' bonded.
  ''' </summary>
  Friend Function PostInitialise() As QUAVIRA.Common.Structures.ICustomMethodResult
    Dim f As Fields = _cfg.Fields

    ' If a Supplier Quote is supplied, default values
    If _cfg.SpawnParameters.GenerateItems AndAlso _cfg.SpawnParameters.SupplierQuoteID.HasValue Then
      ' Get Supplier Quote
      Dim cacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.Get(Nothing, Nothing, Nothing, Nothing, _cfg.SpawnParameters.SupplierQuoteID) : If Not cacheItem.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(cacheItem)
      ' The lookup by quote ID must give exactly one row; zero or several rows return an error
      ' before Rows(0) is read.
      If Not cacheItem.IsSingleRow Then Return New QUAVIRA.Common.Structures.CustomMethodSingleRowDataError(cacheItem)
      With cacheItem.Data.Rows(0)
        If .Field(Of Boolean)(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.ISBONDED) Then
          f.StockTypeIDComboBox.SelectedValue = 3
          f.InBondDeliveryCheckBox.IsChecked = True
          ' Set after the stock type, so even if the stock type change handler runs and clears
          ' this box, it still ends checked.
          f.GenerateItemsCheckBox.IsChecked = True
          f.DeliveryLocationIDComboBox.SelectedValue = 3
          f.SupplierQuoteIDComboBox.SelectedValue = _cfg.SpawnParameters.SupplierQuoteID
        End If

      End With
    End If

    Return New QUAVIRA.Common.Structures.CustomMethodSuccess
  End Function


  Friend Function StockTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
    With _cfg.Fields
      ' Stock type 3 clears generate-items, and any other value clears in-bond delivery.
      If .StockTypeIDComboBox.SelectedValue = 3 Then
        .GenerateItemsCheckBox.IsChecked = False
      Else
        .InBondDeliveryCheckBox.IsChecked = False
      End If
    End With
    Return New QUAVIRA.Common.Structures.CustomMethodSuccess
  End Function


  Friend Function Main_Save() As QUAVIRA.Common.Structures.ICustomMethodResult
    Dim f As Fields = _cfg.Fields
    Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult

    ' Validate
    If f.GenerateItemsCheckBox.IsChecked AndAlso f.SupplierQuoteIDComboBox.SelectedValue Is Nothing Then Return New QUAVIRA.Common.Structures.CustomMethodValidation("A Supplier Quote must be selected for a generated Purchase Order")
    If f.GenerateItemsCheckBox.IsChecked Then
      ' Generation is allowed only for stock type 1, or for type 3 with in-bond checked; for
      ' example, type 2 with generate checked returns the validation message and saves nothing.
      If f.StockTypeIDComboBox.SelectedValue = 1 OrElse (f.StockTypeIDComboBox.SelectedValue = 3 AndAlso f.InBondDeliveryCheckBox.IsChecked) Then
        procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Generate.Execute(f.DeliveryLocationIDComboBox.SelectedValue, f.PurchaseByUIDComboBox.SelectedValue, Nothing, f.ScheduledDeliveryDateDatePicker.Value, f.SupplierQuoteIDComboBox.SelectedValue) : If Not procResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(procResult)
      Else
        Return New QUAVIRA.Common.Structures.CustomMethodValidation("Please select Stock Type 'Duty Paid' or check 'In Bond Delivery' for a generated Purchase Order")
      End If
    Else
      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Save(Nothing, f.CurrencyID, f.DeliveryLocationIDComboBox.SelectedValue, f.ExchangeRate, f.InBondDeliveryCheckBox.IsChecked, f.PurchaseByUIDComboBox.SelectedValue, Nothing, f.ScheduledDeliveryDateDatePicker.Value, f.StockTypeIDComboBox.SelectedValue, f.SupplierID, Nothing) : If Not procResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(procResult)
    End If
    ' Both paths return the new order ID in ReturnValue, and the totals calls below depend on it.
    f.PurchaseOrderID = procResult.ReturnValue

    ' Calc Line & Purchase Order Totals if we've generated Items
    If f.GenerateItemsCheckBox.IsChecked Then
      ' Line totals are computed first, then order totals. If either fails, the error is returned
      ' after the order has already been created.
      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(f.PurchaseOrderID, Nothing) : If Not procResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(procResult)
      procResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(f.PurchaseOrderID, Nothing) : If Not procResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(procResult)
    End If

    Return New QUAVIRA.Common.Structures.CustomMethodSuccess
  End Function

End Class
End Namespace
