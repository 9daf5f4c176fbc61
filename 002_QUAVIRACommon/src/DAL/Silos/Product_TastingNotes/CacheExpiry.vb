' Empties the shared CacheItemList of a long run of RENNONOR.DataLayer types in one call. The
' cached lists for products, prices, stock movements, bonded stock, purchase and sales order
' lines, stocktakes and vouchers are all dropped together. The class holds no state of its own;
' everything it touches is the static cache reached through each type name. A caller invokes
' ExpireSaveRelatedCache once, and the clears run one after another in the order written.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_TastingNotes
''' <summary>
''' Has only a shared method, so callers use it without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Calls Clear on each listed type's CacheItemList in turn, with no return value and no error
    ''' handling. An exception from one Clear therefore stops the run, and every list below it keeps
    ''' its contents. Any further RENNONOR.DataLayer type with a CacheItemList that should be
    ''' emptied together with these needs its own line here, or this call will leave it untouched.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
		' Bonded pick-list, purchase and sale caches come first. Lines run in roughly alphabetical
		' order of type name, which makes a missing type easier to spot when adding one.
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
		' Broking stock and client price caches, including the client price group prices.
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
		RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
		' Movement is cleared together with its stock, location, discontinuation, total and report
		' variants, not only the base cache.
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
		' Product, its category, subcategory and type, and its price caches, including both the
		' valid and the invalid price import lists.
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
		RENNONOR.DataLayer.ProductType.CacheItemList.Clear()
		' Purchase order and sales order line caches in their list, grid, search, delivery,
		' dispatch and analysis forms, plus the credit lines for both.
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
		' Stocktake and stock target caches. StockTake and StocktakeItem differ in letter case, so
		' match the exact type name when adding a line near here.
		RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
		RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
		RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
		RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
		RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
		RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
		RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
		RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
		' Supplier price, variety and voucher caches follow, and the export lookup by SKU is the
		' last list cleared.
		RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
		RENNONOR.DataLayer.Variety.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
		RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
		RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
    End Sub

End Class
End Namespace
