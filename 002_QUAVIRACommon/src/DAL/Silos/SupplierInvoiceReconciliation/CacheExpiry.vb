' Clears cached query results after a supplier invoice reconciliation is saved or deleted, so
' later reads go back to the database. Both shared methods clear the same twelve CacheItemList
' collections reached through RENNONOR.DataLayer, covering purchase order, supplier invoice and
' this silo's own caches; API.Save and API.Delete call them from their Finally blocks.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SupplierInvoiceReconciliation

	Public Class CacheExpiry

		''' <summary>
		''' Called by API.Save; it uses no instance state, only the lists held under
		''' RENNONOR.DataLayer.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()
			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Unallocated.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
		End Sub

		''' <summary>
		''' Called by API.Delete; clears exactly the same lists as ExpireSaveRelatedCache.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()
			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Unallocated.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
		End Sub

	End Class

End Namespace
