Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_CalcIsCurrent
''' <summary>
''' Holds one shared routine that, after a recalculation, empties the in-memory item lists of a
''' fixed set of data-layer classes covering bonded pick lists, purchases, sales, broking stock,
''' movements, stock takes and a product export lookup. Each class keeps its own shared
''' CacheItemList, and the routine keeps no state of its own.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Empties every listed silo cache that holds stock or movement data, regardless of expiry or
    ''' filters, so the next read of each one goes back to the database after a recalculation.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Each line empties one class's own shared list, so a cache left off this list keeps
        ' serving the rows it held before the recalculation.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        ' The export lookup by SKU is cleared too, so an export run afterwards reads current
        ' stock.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub

End Class
End Namespace
