' Runs a bulk delivery check-in for the purchase orders that match the filter values held in
' _cfg.Fields. PostInitialise counts the matching orders into OrderCountTextBox, and Main_Save
' shows that value in its Yes/No prompt, so PostInitialise must run first for the prompt to show a
' count. On Yes, Main_Save makes one delivery movement call for the whole filter. It then reloads
' the matching orders and, for each one, recalculates line totals, head totals and current stock,
' writing progress into the same text box.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Class CustomMethods
  Inherits CloudStreet.WinForms.Base.CustomMethods

  Private _cfg As Configuration

  Friend Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

#Region " POST INITIALISE "

  ''' <summary>
  ''' Uses the same five filter values that Main_Save passes to the list query. On a failed query it
  ''' returns an error and leaves the count box unchanged.
  ''' </summary>
  Friend Function PostInitialise() As ICustomMethodResult
    With _cfg.Fields
      'Load orderlist
      Dim orderListDR = RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.Get(.DeliveryFromDateTextBox.Value, .DeliveryToDateTextBox.Value, .DeliveryLocationID, .PurchaseOrderNoTextBox.Value, .SupplierID)
      If Not orderListDR.Success Then Return New CustomMethodError(orderListDR)
      .OrderCountTextBox.Value = orderListDR.Data.Rows.Count
    End With
    Return New CustomMethodSuccess
  End Function

#End Region

#Region " SAVE "

  Friend Function Main_Save() As ICustomMethodResult

    With _cfg.Fields

      Dim isSuccess As Boolean = False

      ' Any answer other than Yes returns CustomMethodCancel without calling the data layer.
      If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to mark {0} Order(s) as delivered?", .OrderCountTextBox.Value)) = DialogResult.Yes Then

        'Save date change on purchase order head
        Dim deliveryDR = RENNONOR.DataLayer.Movement_PurchaseStockDelivery.Execute(.DeliveryFromDateTextBox.Value, .DeliveryLocationID, Nothing, Nothing, Nothing, .DeliveryToDateTextBox.Value, Nothing, Nothing, Nothing, Nothing, Nothing, .PurchaseOrderNoTextBox.Value, Nothing, .SupplierID)
        ' On failure the count box gets the colour for traffic-light value 3 and its permissions
        ' are reapplied before the error is returned.
        If Not deliveryDR.Success Then
          .OrderCountTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(3)
          .OrderCountTextBox.ControlPermissions.ApplyPermissionType()
          Return New CustomMethodError(deliveryDR)
        End If

        Dim destinationCount As Integer = 1
        .OrderCountTextBox.Font = New Drawing.Font(.OrderCountTextBox.Font, Drawing.FontStyle.Bold)

        'Load orderlist
        Dim orderListDR = RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.Get(.DeliveryFromDateTextBox.Value, .DeliveryToDateTextBox.Value, .DeliveryLocationID, .PurchaseOrderNoTextBox.Value, .SupplierID)
        ' If this reload fails, the delivery movement above has already run and is not undone
        ' here.
        If Not orderListDR.Success Then Return New CustomMethodError(orderListDR)

        'Recalc stock on order lines
        For Each row As DataRow In orderListDR.Data.Rows
          ' destinationCount starts at 1, so with 4 rows the box shows "1 of 4", then "2 of 4",
          ' and so on. Refresh repaints the box at once, so each step shows while the loop is
          ' still running.
          .OrderCountTextBox.Value = String.Format("{0} of {1}", destinationCount, orderListDR.Data.Rows.Count)
          .OrderCountTextBox.Refresh()
          destinationCount += 1

          'Recalcs
          Dim orderLineRecalcDR = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(row.Field(Of Integer)(PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID), Nothing)
          ' A failed recalculation only shows its message: the loop goes on to the next step and
          ' the next order, and the method still returns success.
          If Not orderLineRecalcDR.Success Then MessageBoxHelper.ShowOK(orderLineRecalcDR.UserErrorMessage)

          'Recalc order head totals
          Dim orderRecalcDR = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(row.Field(Of Integer)(PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID), Nothing)
          If Not orderRecalcDR.Success Then MessageBoxHelper.ShowOK(orderRecalcDR.UserErrorMessage)

          'Recalc Stock
          Dim stockRecalcDR = RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(Nothing, Nothing, Nothing, row.Field(Of Integer)(PurchaseOrder_DeliveryCheckInList.Fields.PURCHASEORDERID), Nothing, False)
          If Not stockRecalcDR.Success Then MessageBoxHelper.ShowOK(stockRecalcDR.UserErrorMessage)

        Next

      Else
        Return New CustomMethodCancel
      End If

    End With

    Return New CustomMethodSuccess

  End Function

#End Region

End Class
End Namespace
