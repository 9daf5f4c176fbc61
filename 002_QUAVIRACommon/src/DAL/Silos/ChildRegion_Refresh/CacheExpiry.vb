' Empties the in-memory result caches of many data-layer types in one call, so reads made
' afterwards go to the database instead of reusing earlier results. The class has no state of its
' own; the only shared state it touches is each type's CacheItemList, cleared in turn by one
' parameterless shared method. Where a type's Get works like the ClientInvoiceSummary API, an
' emptied list means its next call finds no matching item, runs its stored procedure and caches
' the new rows with a fresh expiry time.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers.Extensions


Namespace DAL.Silos.ChildRegion_Refresh
''' <summary>
''' Has no fields or instance members, so callers use it only through the shared method on the class
''' name.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' The Clear calls run one after another with no lock around the set, so a read on another
    ''' thread may cache one type again while later types are still being cleared; if any Clear
    ''' throws, none of the ones after it run.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' The detail, duty, summary, list and search forms of a type are cleared together because
        ' each keeps its own cache, and clearing only one would let another still return rows from
        ' before the change.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
        ' Every Movement stock view keeps a separate cache, so each list, editor and report form
        ' is cleared here, not just the base Movement type.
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
        ' Product caches, including the lookups by client and by sales order, are emptied so the
        ' next product read does not reuse an earlier result.
        RENNONOR.DataLayer.Product.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
        ' Purchase and sales order lines and their credit lines are cleared along with all their
        ' list, search, analysis and pick views.
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.Region.CacheItemList.Clear()
        RENNONOR.DataLayer.Region_SimpleList.CacheItemList.Clear()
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
        ' Stocktake, stock target and supplier price caches, including the valid and invalid
        ' import views, are cleared so totals and correction lists are rebuilt on the next read.
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
        ' The list is alphabetical; a new cached type that these processes change needs its own
        ' Clear line here, or its entries stay until their expiry time passes.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub
End Class
End Namespace
