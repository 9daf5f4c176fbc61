' Empties, in one shared call, the CacheItemList of each listed RENNONOR.DataLayer class, so that
' cached product, stock, pricing, order, stocktake and voucher entries held by those classes are
' discarded together. The class holds no state of its own and only reaches into the shared caches
' of the data layer classes. The clears run one after another in the listed order, and the method
' takes no lock and catches nothing, so an exception from one Clear leaves the later caches in the
' list untouched.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_Additional
''' <summary>
''' Has no fields or instance members; its single shared method is called through the class name.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Takes no arguments and returns nothing; calling it twice in a row has the same effect as
    ''' calling it once, because each list is simply emptied again.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Bonded stock caches come first: pick list items, purchase and sale details, duty
        ' details, summaries and their search and list variants.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
        RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
        ' Broking and client price caches, including the combined broking stock list and client
        ' price group prices, so client price lookups drop entries cached before this call.
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
        RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
        ' Movement caches cover the current, location, duty paid, retail, total and
        ' discontinuation stock views, along with the broking stock and report variants.
        RENNONOR.DataLayer.Movement.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
        ' Product caches and their lookups: category, subcategory, type, price, item cost,
        ' selection, flag and label lists, plus pick list items and the producer list.
        RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
        RENNONOR.DataLayer.Producer_List.CacheItemList.Clear
        RENNONOR.DataLayer.Product.CacheItemList.Clear
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear
        RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear
        RENNONOR.DataLayer.Product_Search.CacheItemList.Clear
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.ProductCategory.CacheItemList.Clear
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
        RENNONOR.DataLayer.ProductSubCategory.CacheItemList.Clear
        RENNONOR.DataLayer.ProductType.CacheItemList.Clear
        ' Purchase order line and credit line caches, including the analysis, delivery, delivery
        ' check-in and stock return lists.
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
        ' Sales order caches, running from tasting notes and credit lines through the dispatch,
        ' pick, pending, analysis, short quantity and search lists.
        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
        ' Stocktake and stock target caches, including item totals and the invalid correction
        ' list.
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
        ' Supplier price caches, covering both the valid and the invalid import lists as well as
        ' the simple list.
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
        ' Variety and voucher number caches, with the voucher list and search variants.
        RENNONOR.DataLayer.Variety.CacheItemList.Clear
        RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear
        RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear
        RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear
        ' Last entry; any further data layer cache that should be emptied alongside these must be
        ' added as another line here, since the method has no other way to find caches.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
    End Sub
End Class
End Namespace
