Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Currency

    ''' <summary>
    ''' Holds the two cache-expiry entry points. Although it sits under Currency, it clears cached
    ''' lists from every data area, not only currency records. One call therefore leaves no list
    ''' anywhere holding rows from before the change.
    ''' </summary>
    Public Class CacheExpiry

#Region " Public Shared Procedures "

#Region " Expire "

    ''' <summary>
    ''' Call after any record is saved. Every CacheItemList below is emptied, so the next read of
    ''' any of these lists finds no rows held from before the save. Later screens and reports then
    ''' read current data.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Each line stands alone and nothing here reads a cache, so the order has no effect. The
        ' lines run in type-name order, which makes the two subs easy to compare line by line. If
        ' a CacheItemList is Nothing, its Clear throws a NullReferenceException and every list
        ' after it keeps its old rows. Each one must therefore exist before this runs.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        ' A DataLayer type and each of its suffixed variants (_List, _Search and the like) hold
        ' separate CacheItemList members, so every variant has a line of its own here. A variant
        ' with no line keeps its rows through the save, even when its base type just above it is
        ' cleared.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        ' The eight bonded purchase and sale entries that follow cover details, duty details,
        ' summaries and their searches for both sides. Saving a record of either kind empties all
        ' eight, not only the four on the side that changed.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        ' BondedStockSummary is cleared as a separate entry from the purchase and sale summaries
        ' above it, so emptying those two does nothing to this list.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        ' The broking lists are spread over these three lines and Movement_BrokingStock further
        ' down. The sub keeps type-name order, so a text search for the word is the way to find
        ' all four.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' Client price data sits in ClientPrice, its _List variant, ClientPriceGroupPrice and
        ' BrokingClientPrice above. All four are emptied on every save, whichever record was
        ' saved.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
        ' This entry sits among the C names, not beside the purchase order entries further down,
        ' because the sub keeps strict type-name order.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        ' Currency's own cache is one entry among the rest. Nothing here is limited to currency:
        ' whichever record was saved, the stock, order, price, stocktake and supplier lists are
        ' all cleared too.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Currency.CacheItemList.Clear()
        ' The delivery order line and its _List variant are separate entries. Clearing one leaves
        ' the other as it was.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
        ' The ten Movement entries run from here to Movement_WineSearcherReport. Clearing them
        ' together keeps any Movement-based list from showing rows the plain Movement list no
        ' longer holds.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        ' The _Editor variant of current stock has its own CacheItemList, apart from
        ' Movement_CurrentStock on the line above, so both must be cleared.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        ' PickListItem and BondedPickListItem are separate types. The bonded one is cleared at the
        ' top of the sub, so both kinds of pick list are emptied.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
        ' Fifteen product entries follow, up to ProductSelection: the product lists and searches,
        ' the item cost list, the product price lists and their import lists. Every one is emptied
        ' on each save.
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
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
        ' Price imports are cached as an invalid list and a valid list, each cleared on its own
        ' line. The supplier price imports further down follow the same pattern.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
        ' Visual Basic matches identifiers without regard to case, so the lowercase "validImport"
        ' compiles either way. A case-sensitive text search for "ValidImport" will not find this
        ' line.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
        ' The purchase order entries run from here to PurchaseOrderLine_StockReturnList. They
        ' cover eight header lists, one credit line list and seven line lists, so no purchase
        ' order view keeps rows from before the save.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        ' Order lines are held apart from the order headers above. A save that touches only a
        ' header still empties every line list, because nothing here depends on what was saved.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        ' SalesOrder_TastingNotes sorts ahead of the SalesOrderCreditLine and SalesOrderLine
        ' entries because the sub follows type-name order.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        ' The mixed case in "GridLIst" makes no difference to Visual Basic name lookup. It does
        ' mean a case-sensitive search for "GridList" finds only SalesOrderLine_GridList below.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        ' Thirteen sales order line entries follow, through SalesOrderLine_VCISList, covering
        ' dispatch, picking, pending, short quantity, analysis and search lists. All of them are
        ' cleared together.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        ' The e-mail address variant of sales analysis is a separate type from
        ' SalesOrderLine_SalesAnalysis on the line above, so each needs its own clear.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        ' The stocktake entries are spelled both "StockTake" and "Stocktake". Visual Basic treats
        ' them alike, but a case-sensitive search for either spelling misses some of these six
        ' lines.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        ' StockTarget and its _List variant are the only stock target entries. Both are emptied on
        ' every save.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        ' Thirteen supplier entries close the sub, ending with SupplierQuote. They cover supplier,
        ' supplier invoice (including balance, unallocated and reconciliation), supplier price and
        ' supplier quote lists.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice.CacheItemList.Clear()
        ' The invoice balance list is cleared with the other invoice lists, so no balance read
        ' after the save can come from before it.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Unallocated.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
        ' SupplierQuote has a single entry and no variants, unlike the supplier price entries
        ' above it.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheItemList.Clear()
        ' The WooCommerce export lookup by SKU is cleared along with the rest, so an online-shop
        ' export run after a save reads product data as it now stands.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub


    ''' <summary>
    ''' Call after any record is deleted. This clears exactly the same lists, in the same order, as
    ''' ExpireSaveRelatedCache. A cached DataLayer type added to one sub must be added to the other,
    ''' or its list keeps rows from before the change. After a delete, that can mean a list still
    ''' holding a record that no longer exists.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' The same rules apply as in the save sub. Order has no effect, and a CacheItemList that
        ' is Nothing stops the clearing at that line, leaving every later list unchanged.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        ' This sub and the save sub each clear 101 lists. Counting both, or comparing them line by
        ' line, is the quickest check that a newly cached type went into each of them.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        ' When a bonded purchase or sale record is deleted, all eight bonded detail, duty and
        ' summary entries are emptied. This includes those for the other side of the trade.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        ' Client price lists are emptied whatever was deleted. Removing a supplier, for example,
        ' still clears all client price entries.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Currency.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
        ' The ten Movement entries go together here too. A deleted movement therefore cannot stay
        ' in a stock total or location list while gone from the plain Movement list.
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
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
        ' Deleting a product empties all fifteen product, product price and product selection
        ' entries here, and the product lookup by SKU at the end of the sub as well.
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
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
        ' Purchase order headers, credit lines and lines are all emptied, so a deleted order
        ' leaves no header or line row behind in any of these caches.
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
        ' Tasting notes, sales credit lines and all thirteen sales order line entries are cleared
        ' on any delete. A removed sales line therefore cannot stay in a pick, dispatch or
        ' analysis list.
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
        ' All six stocktake entries, including the totals list, are emptied, so totals cannot
        ' still count an item that was deleted.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        ' Supplier, invoice, price and quote entries all go. A deleted supplier therefore leaves
        ' no row in any supplier-based list here.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Unallocated.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheItemList.Clear()
        ' This is the last of the 101 entries in this sub. A new cached type belongs in both subs,
        ' placed by type name so the two stay aligned line for line.
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub

#End Region

#End Region

    End Class

End Namespace
