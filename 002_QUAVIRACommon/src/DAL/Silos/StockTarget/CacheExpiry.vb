' Empties the in-memory item caches of a fixed set of data-layer types whose contents can change
' when stock target records are written. One shared routine covers saves and another covers
' deletes. Each one calls Clear on every listed CacheItemList in turn, with no state of its own,
' no return value and no checks. The save routine clears fifty caches and the delete routine
' forty-two of them, so a cache added to one list has to be added to the other by hand if both
' operations should drop it.
Option Strict Off
Imports QUAVIRA.Common.DAL.Silos.StockTarget
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.StockTarget
Public Class CacheExpiry
    ''' <summary>
    ''' Runs after a save so that later reads through these types find none of the entries cached
    ''' before it. The calls do not depend on each other, so their order carries no meaning. An
    ''' exception from any one Clear stops every call after it from running.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Bonded pick lists and bonded purchase and sale details, duty details and summaries,
        ' including the purchase summary, its search and the overall bonded summary, which the
        ' delete routine leaves alone.
        DataLayer.BondedPickListItem.CacheItemList.Clear()
        DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        DataLayer.BondedStockSummary.CacheItemList.Clear()
        DataLayer.BrokingBondedStock.CacheItemList.Clear()
        DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' Stock movement caches, including the discontinuation stock list, which only the save
        ' routine clears.
        DataLayer.Movement.CacheItemList.Clear()
        DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
        DataLayer.Movement_LocationStockList.CacheItemList.Clear()
        DataLayer.Movement_RetailStock.CacheItemList.Clear()
        DataLayer.Movement_TotalStockList.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.PickListItem.CacheItemList.Clear()
        DataLayer.Product_AgedStockReport.CacheItemList.Clear()
        DataLayer.ProductItemCost_List.CacheItemList.Clear()
        ' Purchase order line and credit line caches, cleared the same way by both routines.
        DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        ' Sales order line and credit line caches, again the same in both routines.
        DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        ' The three stock take caches here and the product-by-SKU export below are cleared on save
        ' only.
        DataLayer.StockTake.CacheItemList.Clear()
        DataLayer.StockTake_List.CacheItemList.Clear()
        DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        ' The stock target's own single-item and list caches.
        DataLayer.StockTarget.CacheItemList.Clear()
        DataLayer.StockTarget_List.CacheItemList.Clear()
        DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears a subset of the save list. It leaves out the bonded purchase summary and its search,
    ''' the bonded stock summary, the discontinuation stock movements, the three stock take caches
    ''' and the product-by-SKU export, so entries in those caches survive a delete.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        DataLayer.BondedPickListItem.CacheItemList.Clear()
        DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        DataLayer.BrokingBondedStock.CacheItemList.Clear()
        DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        DataLayer.Movement.CacheItemList.Clear()
        DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
        DataLayer.Movement_LocationStockList.CacheItemList.Clear()
        DataLayer.Movement_RetailStock.CacheItemList.Clear()
        DataLayer.Movement_TotalStockList.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.PickListItem.CacheItemList.Clear()
        DataLayer.Product_AgedStockReport.CacheItemList.Clear()
        DataLayer.ProductItemCost_List.CacheItemList.Clear()
        DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        ' Both routines end with the stock target's own item and list caches, so these two are
        ' cleared whichever operation runs.
        DataLayer.StockTarget.CacheItemList.Clear()
        DataLayer.StockTarget_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
