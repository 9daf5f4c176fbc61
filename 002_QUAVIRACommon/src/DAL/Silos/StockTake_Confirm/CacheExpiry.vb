' Clears every cache that the stock take confirmation can affect. The StockTake_Confirm
' API.Execute calls this from its Finally block after usp_ProcessStockTake_Confirm has run. The
' call happens whether the procedure succeeded or failed. Confirmation reaches wider than a save
' or delete, so the bonded stock and movement caches are cleared here as well.
Imports QUAVIRA.Common.DAL.Silos.BondedPickListItem
Imports QUAVIRA.Common.DAL.Silos.BondedPickListItem_List
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_Search
Imports QUAVIRA.Common.DAL.Silos.BondedStockSummary
Imports QUAVIRA.Common.DAL.Silos.Movement
Imports QUAVIRA.Common.DAL.Silos.Movement_DiscontinuationStock
Imports QUAVIRA.Common.DAL.Silos.Movement_WineSearcherReport
Imports QUAVIRA.Common.DAL.Silos.StockTake
Imports QUAVIRA.Common.DAL.Silos.StockTake_List
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_InvalidCorrectionList
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_List
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_Totals
Imports QUAVIRA.Common.DAL.Silos.WooCommerceExport_ProductBySKU
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.StockTake_Confirm
	Public Class CacheExpiry
		''' <summary>
		''' Clears nineteen lists: bonded pick list, bonded stock purchase, sale and summary,
		''' movement, all six stock take caches, and the WooCommerce product-by-SKU export.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
			RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
			RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
			RENNONOR.DataLayer.Movement.CacheItemList.Clear
			RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
			RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
			' These six are the same lists that the StockTake save and delete expiry clears.
			RENNONOR.DataLayer.StockTake.CacheItemList.Clear
			RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
			RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
			' The WooCommerce export cache is included, so the export is also dropped after a
			' confirmation.
			RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
		End Sub
	End Class

End Namespace
