' Empties the in-memory cache lists of many data-layer silos, all reached through the shared
' QUAVIRA.Common.Helpers.RENNONOR.DataLayer object, after a delivery method is saved or deleted.
' Both subs are shared and stateless: they only call Clear on each silo's CacheItemList and return
' nothing. The lists reach beyond delivery methods to clients, receipts, bonded stock, movements,
' products and sales orders, since data cached there can depend on a delivery method. In the list
' API below, Get takes the stored procedure path whenever its list holds no matching item, so an
' emptied list makes the next read reload.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DeliveryMethod

  Public Class CacheExpiry

    ''' <summary>
    ''' Clears the caches to drop after a save; it covers the same silos as ExpireDeleteRelatedCache
    ''' except the two delivery cost caches.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' Each Clear is independent of the others, so the order of the calls below has no effect on
      ' the result.
      With QUAVIRA.Common.Helpers.RENNONOR.DataLayer

        .BondedStockPurchaseDetails.CacheItemList.Clear()
        .BondedStockSaleDetails.CacheItemList.Clear()
        .BondedStockSaleDutyDetails.CacheItemList.Clear()
        .BrokingBondedStock.CacheItemList.Clear()
        .BrokingStock_CombinedList.CacheItemList.Clear()
        .Client.CacheItemList.Clear()
        .Client_List.CacheItemList.Clear()
        .Client_Search.CacheItemList.Clear()
        .Client_SimpleList.CacheItemList.Clear()
        .ClientReceipt.CacheItemList.Clear()
        .ClientReceiptReconciliation.CacheItemList.Clear()
        .ClientStatementReceipt.CacheItemList.Clear()
        .ClientStatementSalesOrder.CacheItemList.Clear()

        ' The delivery method silos themselves, both the single record and the list.
        .DeliveryMethod.CacheItemList.Clear()
        .DeliveryMethod_List.CacheItemList.Clear()

        ' Movement caches, including the report variant, are dropped too.
        .Movement.CacheItemList.Clear()
        .Movement_WineSearcherReport.CacheItemList.Clear()

        .Product_BySalesOrder.CacheItemList.Clear()

        ' Sales order header caches: editor, list, dispatch, invoice and report views.
        .SalesOrder.CacheItemList.Clear()
        .SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        .SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        .SalesOrder_DispatchList.CacheItemList.Clear()
        .SalesOrder_Editor.CacheItemList.Clear()
        .SalesOrder_InvoiceReport.CacheItemList.Clear()
        .SalesOrder_List.CacheItemList.Clear()
        .SalesOrder_Report.CacheItemList.Clear()
        .SalesOrderCreditLine.CacheItemList.Clear()
        .SalesOrderCreditLine_GridLIst.CacheItemList.Clear()

        ' Sales order line caches, from grid and pick lists to sales analysis and short quantity
        ' views.
        .SalesOrderLine.CacheItemList.Clear()
        .SalesOrderLine_DispatchList.CacheItemList.Clear()
        .SalesOrderLine_GridList.CacheItemList.Clear()
        .SalesOrderLine_List.CacheItemList.Clear()
        .SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        .SalesOrderLine_PendingList.CacheItemList.Clear()
        .SalesOrderLine_PickList.CacheItemList.Clear()
        .SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        .SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        .SalesOrderLine_Search.CacheItemList.Clear()
        .SalesOrderLine_ShortQty.CacheItemList.Clear()
        .SalesOrderLine_VCISList.CacheItemList.Clear()
      End With

    End Sub

    ''' <summary>
    ''' Clears the caches to drop after a delete: every silo cleared on save plus DeliveryBandCost
    ''' and DeliveryItemCost.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      With QUAVIRA.Common.Helpers.RENNONOR.DataLayer

        .BondedStockPurchaseDetails.CacheItemList.Clear()
        .BondedStockSaleDetails.CacheItemList.Clear()
        .BondedStockSaleDutyDetails.CacheItemList.Clear()
        .BrokingBondedStock.CacheItemList.Clear()
        .BrokingStock_CombinedList.CacheItemList.Clear()
        .Client.CacheItemList.Clear()
        .Client_List.CacheItemList.Clear()
        .Client_Search.CacheItemList.Clear()
        .Client_SimpleList.CacheItemList.Clear()
        .ClientReceipt.CacheItemList.Clear()
        .ClientReceiptReconciliation.CacheItemList.Clear()
        .ClientStatementReceipt.CacheItemList.Clear()
        .ClientStatementSalesOrder.CacheItemList.Clear()
        ' The two caches found here and not on the save path.
        .DeliveryBandCost.CacheItemList.Clear()
        .DeliveryItemCost.CacheItemList.Clear()

        .DeliveryMethod.CacheItemList.Clear()
        .DeliveryMethod_List.CacheItemList.Clear()

        .Movement.CacheItemList.Clear()
        .Movement_WineSearcherReport.CacheItemList.Clear()

        .Product_BySalesOrder.CacheItemList.Clear()

        .SalesOrder.CacheItemList.Clear()
        .SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
        .SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
        .SalesOrder_DispatchList.CacheItemList.Clear()
        .SalesOrder_Editor.CacheItemList.Clear()
        .SalesOrder_InvoiceReport.CacheItemList.Clear()
        .SalesOrder_List.CacheItemList.Clear()
        .SalesOrder_Report.CacheItemList.Clear()
        .SalesOrderCreditLine.CacheItemList.Clear()
        .SalesOrderCreditLine_GridLIst.CacheItemList.Clear()

        .SalesOrderLine.CacheItemList.Clear()
        .SalesOrderLine_DispatchList.CacheItemList.Clear()
        .SalesOrderLine_GridList.CacheItemList.Clear()
        .SalesOrderLine_List.CacheItemList.Clear()
        .SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        .SalesOrderLine_PendingList.CacheItemList.Clear()
        .SalesOrderLine_PickList.CacheItemList.Clear()
        .SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        .SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        .SalesOrderLine_Search.CacheItemList.Clear()
        .SalesOrderLine_ShortQty.CacheItemList.Clear()
        .SalesOrderLine_VCISList.CacheItemList.Clear()
      End With

    End Sub

  End Class

End Namespace
