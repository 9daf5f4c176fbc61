' Holds two shared routines that reset in-memory caches of data-layer types. Each routine calls
' Clear on the CacheItemList of a fixed set of types, reaching each one through its type name with
' no instance or argument. ExpireDeleteRelatedCache clears every cache that ExpireSaveRelatedCache
' clears. It also clears broking, client price, product, product price, sales order, stock take,
' stock target and supplier price caches, plus further movement caches. Neither routine returns a
' value or checks whether a cache held anything, so calling one again only repeats the same Clear
' calls.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrderLine
    ''' <summary>
    ''' The class has no fields or instance members, and both routines are Shared, so callers use
    ''' the class name and nothing here keeps state between calls.
    ''' </summary>
    Public Class CacheExpiry

#Region "ExpireSaveRelatedCache"

        ''' <summary>
        ''' Clears the narrower set: bonded stock, purchase order, purchase order line and a few
        ''' related caches. A cache missing from this list, such as Product_List, keeps its contents
        ''' through this call and is cleared only by ExpireDeleteRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Bonded pick list and bonded stock caches come first. Each item cache is cleared
            ' together with its _List, _Search or summary forms, so neither the single-record
            ' cache nor a list drawn from the same rows keeps entries from before the call.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' The calls run one after another with no error handling, so an exception from any
            ' Clear skips every call below it in this routine.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' Only three movement caches are cleared here; the delete routine clears these three
            ' and seven more movement views.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            ' ProductItemCost_List is the only product-related cache in this routine; the other
            ' product caches are left as they are on this path.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            ' The purchase order header cache and its seven list and search forms, followed by the
            ' credit line cache.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            ' The purchase order line cache itself and its six list, search and delivery forms.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' SupplierInvoice_Balance and WooCommerceExport_ProductBySKU close the list; the
            ' delete routine clears both as well.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

        End Sub

#End Region

#Region "ExpireDeleteRelatedCache"

        ''' <summary>
        ''' Clears a wider set than ExpireSaveRelatedCache. Every cache named there is also named
        ''' here, in the same alphabetical position, with the extra caches placed between them. A
        ''' cache added to the save routine but not here would stay populated after this routine
        ''' runs, even though the save routine clears it.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' As in the save routine, the calls run in alphabetical order of type name with no
            ' dependency between them, and an exception from any one stops the rest.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            ' The save list clears this duty list too, along with the bonded sale details and
            ' summaries.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' The broking stock and broking client price caches are cleared only by this routine.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Client price and client price group caches, which the save routine does not clear.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' Movement plus its broking, current, editor, location, duty paid, retail, total,
            ' discontinuation and report views. Only Movement, Movement_DiscontinuationStock and
            ' Movement_WineSearcherReport are shared with the save routine.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            ' PickListItem is a different type from BondedPickListItem and needs its own Clear
            ' call.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            ' Product caches, from the single item through the aged stock, client, sales order,
            ' flag, label, list, search and simple list forms.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            ' ProductPrice and its list and import caches; ProductSelection follows before the
            ' purchase order group.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            ' From here to PurchaseOrderLine_StockReturnList, the entries match the save routine's
            ' purchase order and purchase order line block one for one.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' Sales order caches: tasting notes, credit lines, and the sales order line item with
            ' its grid, dispatch, pending, pick, analysis, search, short quantity, comparison and
            ' other list forms. None of them are cleared on the save path.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            ' Stock take and stock take item caches, including totals and the invalid correction
            ' list.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            ' Stock target caches, then SupplierInvoice_Balance, which the save routine also
            ' clears.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            ' Supplier price caches with their list, simple list and import forms, cleared only
            ' here.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' The final entry is shared with the save routine, so both routines end on the same
            ' cache.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

        End Sub

#End Region

    End Class
End Namespace
