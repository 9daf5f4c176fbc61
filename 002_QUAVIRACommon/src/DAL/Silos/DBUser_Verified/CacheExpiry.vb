Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_Verified
    ''' <summary>
    ''' Holds no state of its own and has only shared members, so callers use it without creating an
    ''' instance.
    ''' </summary>
    Public Class CacheExpiry

#Region "Public Shared Methods"

        ''' <summary>
        ''' Empties every data-layer cache named below, one list after another. Nothing here makes
        ''' the sequence atomic, so code reading at the same time can find some lists already empty
        ''' and others still full. Any cache list not named here keeps its contents. A new DataLayer
        ''' type with a CacheItemList has to be added to this method, or its entries outlive this
        ''' call. The lists cover orders, stock, clients, prices, imports, logs, users, permissions,
        ''' configuration and schedules.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each list is reached through its DataLayer type name rather than through an
            ' instance, so one call here empties it for every user of that type in the process.
            ' The four bonded pick list caches are cleared back to back, so once they are done
            ' none of their list or item entries from before the call remain.
            DataLayer.BondedPickList.CacheItemList.Clear
            DataLayer.BondedPickList_List.CacheItemList.Clear
            DataLayer.BondedPickListItem.CacheItemList.Clear
            DataLayer.BondedPickListItem_List.CacheItemList.Clear
            ' The bonded purchase, sale and duty detail caches are emptied in the same run as the
            ' summaries built over them, so a summary entry held from before does not outlast the
            ' details it came from.
            DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
            DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
            DataLayer.BondedStockSaleDetails.CacheItemList.Clear
            DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
            DataLayer.BondedStockSaleSummary.CacheItemList.Clear
            DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
            DataLayer.BondedStockSummary.CacheItemList.Clear
            ' Broking stock and broking client price caches are cleared beside the bonded ones.
            ' Any exception from a Clear above stops the method before this line, and these lists
            ' and all later ones keep their entries.
            DataLayer.BrokingBondedStock.CacheItemList.Clear
            DataLayer.BrokingClientPrice.CacheItemList.Clear
            DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
            ' Every client cache variant is cleared here: single record, list, search and simple
            ' list. For example, if Client.Clear throws, the bonded and broking lists above are
            ' already empty, Client_List and everything after it still hold old entries, and the
            ' menu count flag below is never set.
            DataLayer.Client.CacheItemList.Clear
            DataLayer.Client_List.CacheItemList.Clear
            DataLayer.Client_Search.CacheItemList.Clear
            DataLayer.Client_SimpleList.CacheItemList.Clear
            DataLayer.ClientInvoiceSummary.CacheItemList.Clear
            DataLayer.ClientPrice.CacheItemList.Clear
            DataLayer.ClientPrice_List.CacheItemList.Clear
            DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
            ' The receipt, balance and reconciliation caches are cleared one after another. After
            ' this call a balance entry cannot be served from a time before the receipts were
            ' dropped, unless a reader refills it first.
            DataLayer.ClientReceipt.CacheItemList.Clear
            DataLayer.ClientReceipt_Balance.CacheItemList.Clear
            DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear
            DataLayer.ClientReceiptReconciliation.CacheItemList.Clear
            DataLayer.ClientStatement.CacheItemList.Clear
            DataLayer.ClientStatement_EmailList.CacheItemList.Clear
            DataLayer.ClientStatement_List.CacheItemList.Clear
            DataLayer.ClientStatementReceipt.CacheItemList.Clear
            DataLayer.ClientStatementSalesOrder.CacheItemList.Clear
            ' The two CommType caches are cleared here, apart from the invoice summary and
            ' purchase order caches whose names they carry. A failing Clear between the two groups
            ' leaves one group empty and the other still full.
            DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear
            DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
            DataLayer.ContactLog.CacheItemList.Clear
            DataLayer.ContactLog_ActionCount.CacheItemList.Clear
            ' The menu count flag is set straight after ContactLog_ActionCount is emptied, so the
            ' count is marked for refresh together with its cache. If a Clear above this line
            ' throws, the flag is never set. If one below throws, the flag is set but every later
            ' list still holds its old entries.
            IsRefreshMenuCount = True
            ' These two contact log lists are cleared only after the menu count flag has been set.
            ' A reader running at the same time that reacts to the flag can still reach their old
            ' entries.
            DataLayer.ContactLog_ActionList.CacheItemList.Clear
            DataLayer.ContactLog_List.CacheItemList.Clear
            ' DBUser_SimpleList is cleared here, well before the other user caches near the end.
            ' For a while it is empty while those still hold entries.
            DataLayer.DBUser_SimpleList.CacheItemList.Clear
            DataLayer.EventLog_Sage.CacheItemList.Clear
            DataLayer.EventLog_WooCommerce.CacheItemList.Clear
            DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear
            ' All ten movement caches are cleared in a row, covering current, broking, retail,
            ' discontinued, location and total stock views as well as the report view.
            DataLayer.Movement.CacheItemList.Clear
            DataLayer.Movement_BrokingStock.CacheItemList.Clear
            DataLayer.Movement_CurrentStock.CacheItemList.Clear
            DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear
            DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
            DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear
            DataLayer.Movement_LocationStockList.CacheItemList.Clear
            DataLayer.Movement_RetailStock.CacheItemList.Clear
            DataLayer.Movement_TotalStockList.CacheItemList.Clear
            DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
            DataLayer.PickList.CacheItemList.Clear
            DataLayer.PickList_List.CacheItemList.Clear
            DataLayer.PickListItem.CacheItemList.Clear
            ' Product caches are cleared before the product price caches. While the method runs, a
            ' product view can already be empty while a price view for the same product still
            ' holds entries.
            DataLayer.Product.CacheItemList.Clear
            DataLayer.Product_AgedStockReport.CacheItemList.Clear
            DataLayer.Product_ByClientID.CacheItemList.Clear
            DataLayer.Product_BySalesOrder.CacheItemList.Clear
            DataLayer.Product_FlagList.CacheItemList.Clear
            DataLayer.Product_LabelList.CacheItemList.Clear
            DataLayer.Product_List.CacheItemList.Clear
            DataLayer.Product_Search.CacheItemList.Clear
            DataLayer.Product_SimpleList.CacheItemList.Clear
            DataLayer.ProductItemCost_List.CacheItemList.Clear
            ' The valid and invalid import caches for product prices are both emptied. Rows held
            ' from an earlier import are therefore not served after this call. The type names are
            ' used exactly as declared, including their differing case.
            DataLayer.ProductPrice.CacheItemList.Clear
            DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
            DataLayer.ProductPrice_List.CacheItemList.Clear
            DataLayer.ProductPrice_validImport.CacheItemList.Clear
            DataLayer.ProductSelection.CacheItemList.Clear
            ' Purchase order header caches are cleared first, then credit line and line caches.
            ' All three levels end empty only if every Clear in between succeeds.
            DataLayer.PurchaseOrder.CacheItemList.Clear
            DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear
            DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear
            DataLayer.PurchaseOrder_List.CacheItemList.Clear
            DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
            DataLayer.PurchaseOrder_Search.CacheItemList.Clear
            DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear
            DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear
            DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
            DataLayer.PurchaseOrderLine.CacheItemList.Clear
            DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
            DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
            DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
            DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
            DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
            DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
            ' Sales order caches follow the same order as purchase orders: header views first,
            ' then credit lines, then line views.
            DataLayer.SalesOrder.CacheItemList.Clear
            DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear
            DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear
            DataLayer.SalesOrder_DispatchList.CacheItemList.Clear
            DataLayer.SalesOrder_Editor.CacheItemList.Clear
            DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear
            DataLayer.SalesOrder_List.CacheItemList.Clear
            DataLayer.SalesOrder_Report.CacheItemList.Clear
            DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
            DataLayer.SalesOrderCreditLine.CacheItemList.Clear
            DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear
            DataLayer.SalesOrderLine.CacheItemList.Clear
            DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear
            DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
            DataLayer.SalesOrderLine_List.CacheItemList.Clear
            DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear
            DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear
            DataLayer.SalesOrderLine_PickList.CacheItemList.Clear
            ' The sales analysis caches, including the e-mail address one, are cleared along with
            ' the sales order line views they sit among.
            DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear
            DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear
            DataLayer.SalesOrderLine_Search.CacheItemList.Clear
            DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear
            DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear
            DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
            ' The stock take header, item, totals and invalid correction caches are emptied
            ' together.
            DataLayer.StockTake.CacheItemList.Clear
            DataLayer.StockTake_List.CacheItemList.Clear
            DataLayer.StocktakeItem.CacheItemList.Clear
            DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
            DataLayer.StocktakeItem_List.CacheItemList.Clear
            DataLayer.StocktakeItem_Totals.CacheItemList.Clear
            DataLayer.StockTarget.CacheItemList.Clear
            DataLayer.StockTarget_List.CacheItemList.Clear
            ' The supplier invoice balance and supplier price caches are cleared, including both
            ' supplier price import caches, which mirrors the product price import pair above.
            DataLayer.SupplierInvoice_Balance.CacheItemList.Clear
            DataLayer.SupplierPrice.CacheItemList.Clear
            DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
            DataLayer.SupplierPrice_List.CacheItemList.Clear
            DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
            DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
            DataLayer.TillReconciliation.CacheItemList.Clear
            DataLayer.TillReconciliation_List.CacheItemList.Clear
            DataLayer.VATRate.CacheItemList.Clear
            ' Export and import log caches close the process group. Every process-related list is
            ' therefore empty before any user or permission cache is touched.
            DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
            DataLayer.WooCommerceImport_Log.CacheItemList.Clear
            DataLayer.WooCommerceImport_LogList.CacheItemList.Clear
            ' The user, permission, role security, SQL user and session caches are emptied here
            ' too. Lookups after this call therefore cannot reuse permission or session entries
            ' that these lists held before it.
            DataLayer.DBUser.CacheItemList.Clear
            ' The three pending e-mail caches are emptied. The next lookup through them cannot be
            ' answered from entries held before this call.
            DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
            DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
            DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
            DataLayer.DBUser_List.CacheItemList.Clear
            DataLayer.DBUser_SQLServerList.CacheItemList.Clear
            ' The permission and role security caches are cleared together with both permission
            ' lists. Permission lookups after the call cannot mix old and new entries from these
            ' lists.
            DataLayer.DBUserPermission.CacheItemList.Clear
            DataLayer.DBUserRoleSecurity.CacheItemList.Clear
            DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
            DataLayer.Permissions.CacheItemList.Clear
            DataLayer.Permissions_Web.CacheItemList.Clear
            DataLayer.SQLUser_Invalid.CacheItemList.Clear
            DataLayer.SQLUser_Missing.CacheItemList.Clear
            ' UnauthorisedSession is cleared last in the security block, so it can still hold
            ' entries while the earlier security lists are being emptied.
            DataLayer.UnauthorisedSession.CacheItemList.Clear
            ' Configuration and scheduler caches come last. A failure in any earlier Clear leaves
            ' them populated.
            DataLayer.Config.CacheItemList.Clear
            DataLayer.Config_UpdateScript.CacheItemList.Clear
            DataLayer.DBSchedule.CacheItemList.Clear
            DataLayer.DBScheduleJob.CacheItemList.Clear
            DataLayer.DBScheduler_List.CacheItemList.Clear
            ' The SQL timeout alert text and list caches are emptied together, so the alert text
            ' cannot outlive the list entries behind it.
            DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
            DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
            ' WebsiteAction is the final Clear. Only when it returns without error have all the
            ' lists named in this method been emptied. If an exception escapes, nothing records
            ' which lists were already cleared.
            DataLayer.WebsiteAction.CacheItemList.Clear
        End Sub

#End Region

    End Class
End Namespace
