' Empties, in one shared call, the cache lists of a long set of RENNONOR.DataLayer types, covering
' delivery and invoice addresses, bonded stock, clients and receipts, movements, purchase orders,
' sales orders and their lines, stock takes, supplier invoices, vouchers and WooCommerce import
' and export. The class keeps no state and takes no arguments. Every call wipes each listed cache
' in full rather than removing single entries, so the next read of any of these types finds
' nothing cached. A cache left off this list keeps its contents through the call.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.Movement_SaleStockDispatch

    Public Class CacheExpiry
        ''' <summary>
        ''' Shared, so callers need no instance. The clears run top to bottom with no error
        ''' handling, so if one Clear throws, every cache listed after it stays filled and the
        ''' exception reaches the caller.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Delivery and invoice address caches are cleared in both record and list form, so
            ' neither a single address nor an address list survives the call.
            RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear
            RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear
            RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear
            RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear
            ' Each bonded stock type comes with details, duty, summary and search variants, and
            ' all of them are cleared. Clearing only the summary would leave the details and duty
            ' caches still holding what they held before the call.
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
            ' The client block also takes in direct debits, receipts, balances, reconciliation and
            ' statements, so those views are emptied along with the client records themselves.
            RENNONOR.DataLayer.Client.CacheItemList.Clear
            RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear
            RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear
            RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear
            RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear
            RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear
            RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear
            ' Commission types looked up by purchase order and delivery order lines are cleared
            ' here, before the movement caches.
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
            RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear
            RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear
            ' Movement and its two report forms are cleared as a block. A new Movement-based cache
            ' needs its own line, because nothing here finds caches by name pattern.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
            ' Purchase orders and purchase order lines are cleared with every list, search,
            ' analysis, delivery check-in and stock-return variant.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
            ' Sales orders and sales order lines make up the largest block, including dispatch,
            ' pick, pending, short-quantity and sales-analysis forms. Every one of them is cleared
            ' unconditionally.
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrder_Unallocated.CacheItemList.Clear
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
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
            ' Stock take caches and supplier invoice balance and reconciliation caches are cleared
            ' next, again in full.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear
            ' Voucher caches and the WooCommerce export and import log caches close the list. A
            ' cache added after these is cleared only if its own line is appended.
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear
        End Sub
    End Class

End Namespace
