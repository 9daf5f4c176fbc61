Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.Client_CalcBalance

    ''' <summary>
    ''' Holds the cache clearing tied to client balance processing.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties every listed silo's cache whatever its ExpiryDateTime, so each silo's next Get
        ''' finds no entry and reruns its stored procedure. A silo left off this list keeps serving
        ''' its cached rows until they expire on their own, so any silo whose data depends on this
        ''' processing must be listed here.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' Covers bonded and broking stock, purchase and sales orders, receipts, statements,
            ' contacts and vouchers as well as the client lists.
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            ' The single-record and list silos for the same entity are cleared by separate calls,
            ' so taking one of a pair off this list leaves that silo serving its cached rows even
            ' though its partner was emptied.
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Clear empties the whole silo, not just the entries for clients whose balances
            ' changed, so the next Get for any client goes back to the database.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            ' Also drops truncated entries, so the next direct-debit Get queries afresh even for
            ' filter sets it served from cache before.
            RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
            ' Each client list, search and simple-list silo gets its own call, and clearing a
            ' search silo drops all of its cached results, whatever filters produced them.
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear()
            ' The receipt balance silos are cleared together with the receipt silo, so a balance
            ' read after this method returns comes from its stored procedure rather than from rows
            ' cached before the balance processing ran.
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            ' The commission-type silos keyed by invoice summary and by purchase order are both
            ' cleared, so either lookup rereads after processing instead of one returning older
            ' cached rows than the other.
            RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.Contact.CacheItemList.Clear()
            RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
            RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            ' The movement and current-stock silos are on the list too, so stock figures read
            ' after this call are fetched again rather than mixed with the fresh order and client
            ' data from other silos.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            ' Nothing here locks the silos or runs the clears as one step, so they are emptied one
            ' after another rather than all at once.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            ' The sales order silos are the largest group here; each report, list, editor and line
            ' variant is cleared by its own name, so a new variant is only refreshed once a line
            ' for it is added.
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
            ' There is no Try block, so an exception from any Clear ends the method at that point
            ' and every silo after it keeps its cached rows until they expire on their own.
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            ' The voucher number silos, including the search silo, are emptied as well, so voucher
            ' lookups after processing rerun their stored procedures.
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            ' The import log silo is listed with the rest, so it is refreshed on its next Get as
            ' well; the Sub returns nothing, so a caller cannot tell how many silos were emptied
            ' before it returned or failed.
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()

        End Sub

    End Class


End Namespace
