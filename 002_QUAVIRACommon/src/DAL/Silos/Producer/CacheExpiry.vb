Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Producer

    ''' <summary>
    ''' Holds the two producer cache-expiry routines. Both are Shared and reach each cache through
    ''' its type name, so callers need no instance and every caller clears the same caches.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Run after a producer record is saved. This clears 83 cached lists covering bonded stock,
        ''' broking, client and supplier prices, stock movements, products, product prices, purchase
        ''' and sales order lines, stocktakes, stock targets and the SKU export lookup. Nothing is
        ''' reloaded here. Each list is refilled by whichever read next needs it, so the first
        ''' reader of each list after a save pays the rebuild cost. This method and
        ''' ExpireDeleteRelatedCache clear the same 83 caches in the same order. A cache added to
        ''' only one of them stays stale after the other operation.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' The calls are kept in name order so the two methods can be compared line by line. If
            ' any Clear throws, the calls below it do not run, and those caches keep their old
            ' rows until the next expiry that completes.
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' All movement-based stock lists are cleared together, including current, location,
            ' duty-paid, retail, total, discontinuation and report lists. Clearing only some would
            ' let a rebuilt list disagree with one still cached from before the save.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' The producer's own record and list caches are in the same set, so the saved record
            ' is re-read rather than served from memory.
            RENNONOR.DataLayer.Producer.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Producer_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' The invalid and valid import lists are both cleared, so neither is rebuilt while the
            ' other still holds older rows.
            RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' The stocktake headers, items, totals and correction lists go together, so a rebuilt
            ' total is never shown beside item rows cached before the save.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' The SKU export lookup is cleared too, so an export run after the save does not read
            ' product rows cached before it.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date

        End Sub

        ''' <summary>
        ''' Run after a producer record is deleted. This clears the same 83 caches as
        ''' ExpireSaveRelatedCache, so no list cached before the delete keeps showing rows for the
        ''' removed producer. Keep the two methods in step when a dependent cache is added or
        ''' dropped.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' As on the save path, a throw from any Clear leaves every cache below it uncleared
            ' and still holding rows from before the delete.
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' The removed producer's own record and list caches are cleared here as well, so a
            ' lookup after the delete goes back to current data instead of returning the cached
            ' record.
            RENNONOR.DataLayer.Producer.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Producer_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
            ' This is the last cache cleared. When this line completes, every listed cache is
            ' empty and will be rebuilt on its next use.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear() ' clear the cache so it can be re-built on the next usage and be up-to-date
        End Sub

    End Class

End Namespace
