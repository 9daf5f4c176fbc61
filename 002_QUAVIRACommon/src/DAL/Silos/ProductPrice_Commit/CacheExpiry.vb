' Drops cached query results across 81 data-layer silos after the ProductPrice_Commit process
' runs. The ProductPrice_Commit API's Execute calls ExpireProcessRelatedCache from its Finally
' block, so it runs whether the stored procedure succeeded, raised a SqlException or the
' connection failed to open. The single Shared method keeps no state of its own. Each line hands
' one silo's CacheItemList, reached through the shared RENNONOR.DataLayer object, to the generic
' Extensions.Clear. The type argument names that same silo's CacheItem class. No line reads
' anything another line writes.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductPrice_Commit

  ''' <summary>
  ''' Collates the list of items to remove from the Cache based on this procedure.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Clears the cache items related to this procedure.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' Bonded stock silos come first, and the list runs by silo name, so a new silo is slotted in
      ' by name. Each line must take the type argument and the list from the same silo, for
      ' example BondedPickListItem.CacheItem with DataLayer.BondedPickListItem.CacheItemList.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedPickListItem.CacheItem)(RENNONOR.DataLayer.BondedPickListItem.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedPickListItem_List.CacheItem)(RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockPurchaseDetails.CacheItem)(RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockPurchaseDutyDetails.CacheItem)(RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockPurchaseSummary.CacheItem)(RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockPurchaseSummary_Search.CacheItem)(RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockSaleDetails.CacheItem)(RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockSaleDutyDetails.CacheItem)(RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockSaleSummary.CacheItem)(RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockSaleSummary_Search.CacheItem)(RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BondedStockSummary.CacheItem)(RENNONOR.DataLayer.BondedStockSummary.CacheItemList)
      ' Broking silos. A silo left out of this method keeps whatever its CacheItemList held before
      ' the commit, so the set of lines here alone decides what a product price commit expires.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BrokingBondedStock.CacheItem)(RENNONOR.DataLayer.BrokingBondedStock.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BrokingClientPrice.CacheItem)(RENNONOR.DataLayer.BrokingClientPrice.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.BrokingStock_CombinedList.CacheItem)(RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList)
      ' Client price silos, including ClientPriceGroupPrice. The method takes no arguments, so it
      ' cannot pick out the products or clients a commit touched, and every listed cache is
      ' dropped whole.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ClientPrice.CacheItem)(RENNONOR.DataLayer.ClientPrice.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ClientPrice_List.CacheItem)(RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ClientPriceGroupPrice.CacheItem)(RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList)
      ' The ten Movement silos, covering views such as current, location, retail and total stock
      ' lists. They are cleared even when the stored procedure failed, because the caller runs
      ' this from a Finally block.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement.CacheItem)(RENNONOR.DataLayer.Movement.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_BrokingStock.CacheItem)(RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_CurrentStock.CacheItem)(RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_CurrentStock_Editor.CacheItem)(RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_DiscontinuationStock.CacheItem)(RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_LocationStock_DutyPaidList.CacheItem)(RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_LocationStockList.CacheItem)(RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_RetailStock.CacheItem)(RENNONOR.DataLayer.Movement_RetailStock.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_TotalStockList.CacheItem)(RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Movement_WineSearcherReport.CacheItem)(RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PickListItem.CacheItem)(RENNONOR.DataLayer.PickListItem.CacheItemList)
      ' Product silos, from Product through ProductItemCost_List. Names with an underscore after
      ' Product sort ahead of ProductItemCost here, so the order is by name with the underscore
      ' first rather than by raw character codes.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product.CacheItem)(RENNONOR.DataLayer.Product.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_AgedStockReport.CacheItem)(RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_ByClientID.CacheItem)(RENNONOR.DataLayer.Product_ByClientID.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_BySalesOrder.CacheItem)(RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_FlagList.CacheItem)(RENNONOR.DataLayer.Product_FlagList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_LabelList.CacheItem)(RENNONOR.DataLayer.Product_LabelList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_List.CacheItem)(RENNONOR.DataLayer.Product_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_Search.CacheItem)(RENNONOR.DataLayer.Product_Search.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.Product_SimpleList.CacheItem)(RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ProductItemCost_List.CacheItem)(RENNONOR.DataLayer.ProductItemCost_List.CacheItemList)
      ' The ProductPrice silo itself, whose CacheItem carries only a nullable ProductPriceID and
      ' builds one Int input parameter from it. Clearing it means no ProductPrice result cached
      ' before the commit remains in that list.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ProductPrice.CacheItem)(RENNONOR.DataLayer.ProductPrice.CacheItemList)
      ' The price import silos, InvalidImport and validImport, are cleared next to
      ' ProductPrice_List. VB ignores case in names, so the lower-case v in validImport binds to
      ' the silo as it is declared.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ProductPrice_InvalidImport.CacheItem)(RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ProductPrice_List.CacheItem)(RENNONOR.DataLayer.ProductPrice_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ProductPrice_validImport.CacheItem)(RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.ProductSelection.CacheItem)(RENNONOR.DataLayer.ProductSelection.CacheItemList)
      ' Purchase order silos, eight calls covering credit lines and the order line views. They run
      ' in sequence inside Execute's Finally block, so Execute returns its ProcResult only after
      ' every list here has been passed to Clear.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderCreditLine.CacheItem)(RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine_AnalysisList.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine_DeliveryCheckInList.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine_DeliveryList.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine_List.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine_Search.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.PurchaseOrderLine_StockReturnList.CacheItem)(RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList)
      ' Sales order silos, the longest group at sixteen calls, running from
      ' SalesOrder_TastingNotes through SalesOrderLine_VCISList.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrder_TastingNotes.CacheItem)(RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderCreditLine.CacheItem)(RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList)
      ' The GridLIst spelling only has to match the declared silo letter for letter, because VB
      ' compares names without regard to case.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderCreditLine_GridLIst.CacheItem)(RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine.CacheItem)(RENNONOR.DataLayer.SalesOrderLine.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_DispatchList.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_GridList.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_List.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_LookUpInfo.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_PendingList.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_PickList.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_SalesAnalysis.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_Search.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_ShortQty.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_TradingComparison.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SalesOrderLine_VCISList.CacheItem)(RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList)
      ' Stocktake silos, six calls, written both as StockTake and Stocktake. Each spelling must
      ' match a declared silo namespace, including the totals and invalid correction lists.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StockTake.CacheItem)(RENNONOR.DataLayer.StockTake.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StockTake_List.CacheItem)(RENNONOR.DataLayer.StockTake_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StocktakeItem.CacheItem)(RENNONOR.DataLayer.StocktakeItem.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StocktakeItem_InvalidCorrectionList.CacheItem)(RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StocktakeItem_List.CacheItem)(RENNONOR.DataLayer.StocktakeItem_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StocktakeItem_Totals.CacheItem)(RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
      ' Stock target silos, the single-row cache and its list.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StockTarget.CacheItem)(RENNONOR.DataLayer.StockTarget.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.StockTarget_List.CacheItem)(RENNONOR.DataLayer.StockTarget_List.CacheItemList)
      ' Supplier price silos follow the same set as the ProductPrice group above: the single-row
      ' cache, list, simple list and both import results.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SupplierPrice.CacheItem)(RENNONOR.DataLayer.SupplierPrice.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SupplierPrice_InvalidImport.CacheItem)(RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SupplierPrice_List.CacheItem)(RENNONOR.DataLayer.SupplierPrice_List.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SupplierPrice_SimpleList.CacheItem)(RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList)
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.SupplierPrice_ValidImport.CacheItem)(RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList)
      ' Last call. The WooCommerce export lookup by SKU is the only export silo cleared here. Once
      ' this returns, Execute goes on to close and dispose its database connection.
      DAL.Helpers.Extensions.Clear(Of DAL.Silos.WooCommerceExport_ProductBySKU.CacheItem)(RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList)
    End Sub

  End Class

End Namespace
