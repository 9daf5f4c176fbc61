' Empties the in-memory cache lists of a fixed set of data-layer silos reached through
' RENNONOR.DataLayer, so nothing held in those lists before a product copy remains afterwards. It
' keeps no state of its own, and its one shared method clears each listed CacheItemList in turn.
' API.Execute calls it from its Finally block after the copy procedure has either completed or
' failed, and before the connection is closed, so the caches are dropped however the call ended.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_Copy
    ''' <summary>
    ''' Holds no instance data, so callers use the shared method directly without creating an
    ''' object.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' The clears are unconditional and run in the order written; if one throws, the lists
        ''' after it keep their items and the exception passes to the caller, which in API.Execute
        ''' is its Finally block.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each Clear empties the existing list object instead of replacing it, so any code
            ' holding a reference to a silo's CacheItemList sees it empty too. The lines follow
            ' the alphabetical order of silo names; to cover another silo, add its line in its
            ' alphabetical place.
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' Each named silo is cleared by its own line, and nothing here relies on one silo's
            ' Clear also emptying another silo, such as a base list and its _List or _Search
            ' variant.
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            ' Every Movement stock view is included, from current and retail stock to location and
            ' total lists, so no stock figure cached before the copy survives it.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.Producer_List.CacheItemList.Clear()
            ' The single Product cache and each Product list, search and lookup variant are
            ' cleared together, so no product view keeps rows read before the copy ran.
            RENNONOR.DataLayer.Product.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductCategory.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSubCategory.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductTagItem.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductType.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductVariety.CacheItemList.Clear()
            ' Order-line caches on both the purchase side and the sales side are cleared,
            ' including their analysis, dispatch, pick and search lists.
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            ' Stocktake and stock-target caches, with their item, total and list variants, are
            ' emptied here as well.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            ' The supplier price caches include both the valid-import and invalid-import lists,
            ' and each is cleared separately.
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.Variety.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            ' This is the last entry; when the method returns, Clear has been called once on each
            ' listed silo's CacheItemList.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
