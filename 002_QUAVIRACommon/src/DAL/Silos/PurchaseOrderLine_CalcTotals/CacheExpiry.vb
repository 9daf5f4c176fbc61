' Empties the cached result lists of many data silos whose results can depend on purchase order
' line totals, so each one queries the database on its next read. The CalcTotals API calls it from
' a Finally block, so it runs after every Execute, whether or not the procedure succeeded. A silo
' that comes to depend on these totals needs its own line here, or it can keep serving old results
' until its entries expire.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_CalcTotals
Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()

    ' Each list is emptied whole, not just the entries for the order that was processed, so every
    ' filter combination refetches.
    RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
    RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
    RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
    RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
    RENNONOR.DataLayer.Movement.CacheItemList.Clear
    RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
    RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
    RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
    RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
    RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear
    ' Clears a silo outside the purchase order and bonded stock groups, because its results are
    ' also listed as affected by line totals.
    RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear

  End Sub

End Class
End Namespace
