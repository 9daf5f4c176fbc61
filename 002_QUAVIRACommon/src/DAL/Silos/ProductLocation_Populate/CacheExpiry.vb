Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductLocation_Populate

    ''' <summary>
    ''' Shares its class name with ProductPriceImport.CacheExpiry. Callers get one or the other by
    ''' namespace.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Clears every listed cache unconditionally. An already empty cache stays empty, and a
        ''' cache left off this list keeps its entries.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' The calls run in the order listed. Nothing here catches, so an exception from one
            ' Clear skips every call after it.
            Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            ' The calls run alphabetically by type name, ignoring case, with an underscore sorting
            ' ahead of a letter. For example, ClientPrice_List comes before ClientPriceGroupPrice.
            ' Putting a new cache at its sorted place makes a missing or doubled line easy to
            ' spot.
            Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            ' The BondedStockPurchase caches come as details, duty details, summary and summary
            ' search. The BondedStockSale caches below mirror them and add a summary list, and
            ' each one needs its own call.
            Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' The three Broking caches sit between the Bonded and Client groups only because of
            ' the sort.
            Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            ' Movement is cleared first, and its nine underscore variants follow, each with its
            ' own call. A new Movement_ view gets expired only if it gets a line here too.
            Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            ' PickListItem is a separate call from BondedPickListItem and BondedPickListItem_List
            ' at the top, so clearing one of these three here does not stand in for the others.
            Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheItemList.Clear()
            ' A worked case of the ordering rule: if Product's Clear throws, every cache above is
            ' already empty. Product_AgedStockReport onward keeps its entries, including both
            ' product price import lists.
            Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            ' The same import list that ProductPriceImport.CacheExpiry clears after each save, so
            ' this routine covers that one too.
            Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            ' ProductPrice_List sorts between the invalid and valid import lists because the sort
            ' ignores case, which puts validImport, with its lowercase v, after List.
            Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            ' Together with ProductPrice_InvalidImport, this makes ExpireSaveRelatedCache a subset
            ' of this routine.
            Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProductType.CacheItemList.Clear()
            ' The purchase order group is the credit line cache, the line cache, then six line
            ' views, from AnalysisList through StockReturnList.
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' SalesOrder_TastingNotes is the only SalesOrder_ entry, and the underscore places it
            ' ahead of SalesOrderCreditLine. The whole sales order block runs before any StockTake
            ' call, so a throw inside it leaves every stocktake, supplier price and voucher cache
            ' untouched.
            Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            ' GridLIst is written with a capital second I. VB matches type names without regard to
            ' case, so this still resolves to the declared type.
            Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            ' StockTake and StockTake_List use a capital T, while the Stocktakeitem entries use a
            ' lowercase t. Under the case-insensitive sort they stay in one run, with the
            ' underscore putting StockTake_List ahead of StocktakeItem.
            Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            ' StockTarget follows the StocktakeItem entries because k sorts before r at the eighth
            ' letter.
            Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            ' Supplier price imports keep their own valid and invalid lists, separate from the
            ' product price import lists above.
            Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            ' The four SupplierPrice_ variants, together with SupplierPrice itself, are cleared
            ' one by one; clearing SupplierPrice does not by this code reach the list, simple list
            ' or import caches.
            Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            ' SupplierPrice_ValidImport capitalises Valid, unlike ProductPrice_validImport.
            ' Because VB ignores case, each line must still name the type exactly once.
            Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' Variety and the VoucherNo caches sit outside the stock and order groups but are
            ' cleared by the same unconditional sequence. A throw anywhere above leaves them
            ' holding their entries.
            Common.Helpers.RENNONOR.DataLayer.Variety.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            ' This is the last of ninety Clear calls, and a cache that sorts after
            ' WooCommerceExport_ProductBySKU belongs below it. When the routine returns normally,
            ' all ninety caches have been cleared in one pass.
            Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
