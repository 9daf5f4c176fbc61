' Clears the in-memory caches of this silo and of related silos reached through DataLayer, so the
' next Get on any of them reloads from the database. Both subs clear the same eighteen lists in
' the same order. API.Save and API.Delete call them from Finally blocks, so the clearing happens
' whether or not the write succeeded.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.PurchaseOrderCreditLine

Public Class CacheExpiry

    ''' <summary>
    ''' Clear empties each list completely rather than removing matching entries. Every cached query
    ''' in these silos is therefore reloaded on next access, including ones unaffected by the
    ''' changed line.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        DataLayer.BondedPickListItem.CacheItemList.Clear()
        DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.PurchaseOrder.CacheItemList.Clear()
        DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
	End Sub

	''' <summary>
	''' Holds the same set as ExpireSaveRelatedCache, so a delete expires exactly what a save does;
	''' a silo added to one list is expired by the other operation only if it is added there too.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		DataLayer.BondedPickListItem.CacheItemList.Clear()
		DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		DataLayer.PurchaseOrder.CacheItemList.Clear()
		DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
		DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
	End Sub

End Class

End Namespace
