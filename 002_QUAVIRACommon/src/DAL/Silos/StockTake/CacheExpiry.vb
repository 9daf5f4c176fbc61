' Clears the stock take cache and five related caches after a stock take is written. API.Save and
' API.Delete each call one of these subs from their Finally block, so the clearing happens whether
' the stored procedure succeeded or threw. Both subs clear the same six lists, so any cached reads
' of these caches are dropped after either write.
Imports QUAVIRA.Common.DAL.Silos.StockTake_List
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_InvalidCorrectionList
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_List
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_Totals
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.StockTake
	Public Class CacheExpiry
		''' <summary>
		''' API.Save calls this after usp_SaveStockTake, including when the save failed or returned
		''' no StockTakeID.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()

			' The StockTake cache is cleared along with the list, item, invalid-correction and
			' totals caches below.
			RENNONOR.DataLayer.StockTake.CacheItemList.Clear

			RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
		End Sub
		''' <summary>
		''' API.Delete calls this after usp_DeleteStockTake; it clears the same six lists as
		''' ExpireSaveRelatedCache.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()

			RENNONOR.DataLayer.StockTake.CacheItemList.Clear

			RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
		End Sub
	End Class

End Namespace
