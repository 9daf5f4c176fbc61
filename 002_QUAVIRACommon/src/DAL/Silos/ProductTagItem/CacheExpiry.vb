' Empties the cache lists of each silo whose data can depend on product tag items, including this
' silo's own list, so the next read in each of those silos goes to the database again. API.Save
' and API.Delete call these from their Finally blocks, so the caches are cleared whether the
' procedure succeeded or failed.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductTagItem
Public Class CacheExpiry

	''' <summary>
	''' Clears eleven silo caches after a save.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
		' The silo's own cache is cleared too, since its cached tag rows are what the save
		' changed.
		RENNONOR.DataLayer.ProductTagItem.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
	End Sub

	''' <summary>
	''' Clears the same eleven lists as ExpireSaveRelatedCache. A silo added to only one method
	''' would keep stale rows after the other operation.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
		RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
		RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.ProductTagItem.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
	End Sub

End Class
End Namespace
