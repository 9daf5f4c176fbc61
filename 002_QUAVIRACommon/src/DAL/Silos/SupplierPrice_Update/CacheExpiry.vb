Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.SupplierPrice_Update
''' <summary>
''' Drops cached data in every silo that depends on supplier prices, so reads after a save go back
''' to the database.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Each list is emptied in full, not only the entries touched by the save. Every cached result
    ''' in these silos reloads on its next Get. The calls do not depend on each other, so their
    ''' order does not matter. A new silo that shows supplier-price-derived data must be added here,
    ''' or it keeps serving rows cached before the save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The lists are cleared one after another with no error handling, so if any Clear throws,
        ' every silo after it in this sequence keeps its old entries and the exception passes to
        ' whoever called ExpireSaveRelatedCache.
        DataLayer.BondedPickListItem.CacheItemList.Clear()
        ' A base silo and each of its variants, such as _List, _Search or _Summary, keep separate
        ' lists, so each variant needs its own Clear; clearing BondedPickListItem alone would
        ' leave BondedPickListItem_List serving old rows.
        DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        DataLayer.BondedStockSummary.CacheItemList.Clear()
        ' The broking silos follow; BrokingStock_CombinedList has its own list apart from
        ' BrokingBondedStock and BrokingClientPrice, so all three are cleared.
        DataLayer.BrokingBondedStock.CacheItemList.Clear()
        DataLayer.BrokingClientPrice.CacheItemList.Clear()
        DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' The client price silos, including the price group prices, are cleared together with the
        ' supplier silos, so client prices are reloaded along with the saved supplier prices.
        DataLayer.ClientPrice.CacheItemList.Clear()
        DataLayer.ClientPrice_List.CacheItemList.Clear()
        DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
        ' The Movement family covers stock views by location, duty paid, retail, total and
        ' discontinuation, plus an editor and a report view; each keeps its own list, so each view
        ' takes its own Clear.
        DataLayer.Movement.CacheItemList.Clear()
        DataLayer.Movement_BrokingStock.CacheItemList.Clear()
        DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
        DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
        DataLayer.Movement_LocationStockList.CacheItemList.Clear()
        DataLayer.Movement_RetailStock.CacheItemList.Clear()
        DataLayer.Movement_TotalStockList.CacheItemList.Clear()
        DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        DataLayer.PickListItem.CacheItemList.Clear()
        ' The product silos are cleared in each form shown, from the full Product entry to the
        ' simple, flag and label lists and the lookups by client or sales order.
        DataLayer.Product.CacheItemList.Clear()
        DataLayer.Product_AgedStockReport.CacheItemList.Clear()
        DataLayer.Product_ByClientID.CacheItemList.Clear()
        DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        DataLayer.Product_FlagList.CacheItemList.Clear()
        DataLayer.Product_LabelList.CacheItemList.Clear()
        DataLayer.Product_List.CacheItemList.Clear()
        DataLayer.Product_Search.CacheItemList.Clear()
        DataLayer.Product_SimpleList.CacheItemList.Clear()
        DataLayer.ProductItemCost_List.CacheItemList.Clear()
        DataLayer.ProductPrice.CacheItemList.Clear()
        ' Product price import lists are cleared in both their invalid and valid forms, so a later
        ' import check reloads them rather than showing results cached before the save.
        DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        DataLayer.ProductPrice_List.CacheItemList.Clear()
        DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        DataLayer.ProductSelection.CacheItemList.Clear()
        ' The purchase order lines and credit lines are cleared with their analysis, delivery,
        ' check-in, search and stock return views.
        DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        ' The sales order lines and credit lines are cleared in each listed view, from dispatch
        ' and pick lists to sales analysis and trading comparison.
        DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        DataLayer.SalesOrderLine.CacheItemList.Clear()
        DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
        DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        ' StockTake and StocktakeItem differ in case and are separate silos, so each is cleared
        ' along with its list and totals views.
        DataLayer.StockTake.CacheItemList.Clear()
        DataLayer.StockTake_List.CacheItemList.Clear()
        DataLayer.StocktakeItem.CacheItemList.Clear()
        DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        DataLayer.StocktakeItem_List.CacheItemList.Clear()
        DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        DataLayer.StockTarget.CacheItemList.Clear()
        DataLayer.StockTarget_List.CacheItemList.Clear()
        ' The supplier price silo itself is cleared here with its list, simple list and invalid
        ' import list.
        DataLayer.SupplierPrice.CacheItemList.Clear()
        DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
        DataLayer.SupplierPrice_List.CacheItemList.Clear()
        DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
        ' This silo's own import cache, so the validated import rows are reloaded after the save.
        DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
        ' Supplier quotes and the export lookup by SKU are the last two entries. New entries can
        ' follow the name order used here, which keeps a missing silo easy to spot.
        DataLayer.SupplierQuote.CacheItemList.Clear()
        DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub

End Class
End Namespace
