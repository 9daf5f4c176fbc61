' Clears the in-memory cache lists of DeliveryOrderLine and of the purchase order, bonded stock,
' movement, supplier invoice and export result sets that draw on its data, so that the next read
' of any of them queries the database again. Both methods reach each list through
' RENNONOR.DataLayer and call Clear on it. They keep no state of their own. They can be called in
' any order and more than once, since clearing an empty list leaves it empty.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryOrderLine
Public Class CacheExpiry
    ''' <summary>
    ''' Expire the Cache items that have extended data, but need to be expired when DeliveryOrderLine data is saved
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Each call empties the whole list, not only the entries tied to the changed line, so
        ' every parameter combination cached for that result set is fetched again on its next
        ' read.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ' The DeliveryOrderLine list itself is cleared along with the lists that depend on it, so
        ' a single-line read after a save does not return the row as it stood before.
        RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Expire the Cache items that have extended data, but need to be expired when DeliveryOrderLine data is deleted
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' Clears the same nineteen lists, in the same order, as ExpireSaveRelatedCache. A list
        ' added to one method is not cleared by the other unless it is added there too.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub

End Class
End Namespace
