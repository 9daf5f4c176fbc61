' Empties the cached item lists held by a long series of data-layer types in one pass, so that
' reads made through those types after the call cannot come from entries cached before it.
' Affected types cover addresses, bonded and broking stock, clients, prices, receipts, statements,
' movements, products, purchase and sales orders and their lines, stocktakes, supplier prices,
' vouchers and WooCommerce import and export data. The class keeps no state of its own and takes
' no input; everything it touches is reached through type names. No call depends on another, so
' the order carries no meaning beyond keeping the list readable.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Product_CalcAvgCostPrice
    ''' <summary>
    ''' Has only a shared member, so callers never need an instance, and creating one would give no
    ''' separate state to act on.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Runs each Clear call in sequence with no error handling, so if one throws, the caches
        ''' listed after it keep their old contents and the exception reaches the caller. Any
        ''' data-layer type whose cache should be expired here must get its own line; a type left
        ''' off this list keeps serving its cached items after the call.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The calls are in alphabetical order of type name, ignoring case, with underscore
            ' variants right after their base name. Keeping that order makes a missing or repeated
            ' entry easy to spot when adding a type.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
            ' Bonded pick lists are cleared in both single and list form, so neither cache can
            ' return rows the other has already dropped.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            ' Purchase-side and sale-side bonded stock caches each come as details, duty details
            ' and summaries, and every variant is cleared, including the search and list forms of
            ' the summaries.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' Broking stock, broking client prices and the combined broking stock list are cleared
            ' together, which covers both the item cache and the combined listing.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Each client query shape, whether single, direct debit, list, search or simple list,
            ' holds a cache of its own, so clearing one does not reach the others.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            ' Client prices and client price group prices are cleared along with the client
            ' records above, so price lookups cannot mix old and fresh data.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            ' Receipt, balance, reconciliation and statement caches follow; the statement entries
            ' include the email list and the receipt and sales order views that sit beside the
            ' statements.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            ' This is the only lookup keyed by purchase order that sits outside the purchase order
            ' group further down, and it falls here because of its name in the alphabetical order.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' Each Movement variant, whether current, broking, discontinued, location, duty-paid,
            ' retail, total or report stock, is a separate cache. All are cleared so that every
            ' stock figure is read again from the source.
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
            ' Ordinary pick list items are cleared here, apart from the bonded pick list caches
            ' above.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheItemList.Clear()
            ' The product caches include lookups by client and by sales order and the aged stock
            ' report as well as the plain product records, so product data reached through any of
            ' these is dropped.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            ' Category, item cost list, and the sub-category and type entries just below are
            ' cleared in the same pass as the products that use them.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            ' Product prices are cleared in plain, list and both import forms. The valid import
            ' entry is spelt with a lower-case v and must keep that exact type name.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType.CacheItemList.Clear()
            ' Every purchase order header view is cleared, from delivery check-in and GRNI
            ' analysis to recipients, search, stock returns and unallocated orders.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            ' Purchase order lines and credit lines are cleared separately from the headers above,
            ' since they are cached under their own types.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' Sales order header caches include the editor, dispatch, invoice and report views, so
            ' each screen or report built on them reloads.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            ' Sales order line caches cover dispatch, grid, lookup, pending, pick, analysis,
            ' search, short quantity, trading comparison and VCIS views, each needing its own
            ' Clear.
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
            ' Stocktake headers and items are cleared in every shape, including invalid
            ' corrections and totals. The differing capitals in StockTake and Stocktake match the
            ' type names as declared.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            ' Stock targets are cleared in single and list form.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            ' Supplier invoice balances and every supplier price shape, from plain, list and
            ' simple list to both import variants, are cleared.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' Variety and voucher number caches, including voucher search and list, are cleared
            ' before the WooCommerce entries.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            ' The WooCommerce export lookup by SKU and both import log caches, including the retry
            ' list, come last. Once the final line runs, the method returns with every listed
            ' cache emptied.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
