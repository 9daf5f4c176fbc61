' Empties the cached results of sixteen other data-layer silos after stock is scrapped. The
' Movement_StockScrap API.Execute calls ExpireProcessRelatedCache from its Finally block, so the
' clearing runs after every call, whether the stored procedure succeeded, raised a SQL error or
' could not open its connection.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Movement_StockScrap
Public Class CacheExpiry
	''' <summary>
	''' Shared and with no state of its own, so it needs no instance; each silo's list is reached
	''' through RENNONOR.DataLayer.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()

		' Expire any caches used for other reads and processes that are used in this silo/process...
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
		' A silo missing from this list keeps its cached items after a scrap, so any silo that
		' reads scrapped stock has to be added here.
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

	End Sub
End Class

End Namespace
