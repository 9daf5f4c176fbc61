' Empties a fixed set of in-memory caches in one pass. A single shared method calls Clear on the
' CacheItemList of each RENNONOR.DataLayer type named below, covering stock, client, order,
' product, supplier, user, permission and log data. The lists are reached through type names
' rather than instances, so they are state shared by every caller in the process, and one call
' affects all of them. Besides the clears, the method sets RENNONOR.IsRefreshMenuCount to True. It
' takes no input and returns nothing, and no line reads what an earlier line changed, so the end
' state does not depend on the order of the clears.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBUser_CheckPassword
    ''' <summary>
    ''' Has no fields or instance members, so callers use CacheExpiry.ExpireProcessRelatedCache()
    ''' directly without creating an object.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Runs the clears one after another with no Try block. If any Clear call throws, the
        ''' exception leaves this method and no line after the failing one runs. The caches further
        ''' down are then left untouched, and the menu-count flag stays unset if the failure comes
        ''' before it.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' Process related cache below
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            ' Each entity's cache is cleared together with its _List, _Search or summary variants.
            ' Clearing only one of a pair would leave the other still holding its entries. For
            ' example, emptying BondedPickList but not BondedPickList_List would leave the list
            ' cache with entries that the single-item cache no longer has.
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' The client group spans clients, prices, receipts and statements. Nothing finds the
            ' caches automatically, so a newly cached client type stays filled after this call
            ' until its own Clear line is added here.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' This line sets a flag instead of clearing a list, and it runs on every call. It sits
            ' right after the ContactLog_ActionCount cache is emptied. No line between here and
            ' the end of the method reads the flag, so moving it within the method would not
            ' change the final state.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
            ' Movement data is cached separately for each stock view, such as current, location,
            ' duty-paid, retail, total, broking and discontinuation stock. Each view holds its own
            ' list, so each needs its own Clear.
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
            RENNONOR.DataLayer.PickList.CacheItemList.Clear()
            RENNONOR.DataLayer.PickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            ' Product caches include flag, label, aged-stock and client-specific lists, and the
            ' price caches split into valid and invalid import lists. Each import list is cleared
            ' separately, so both are empty after the call.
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
            ' Purchase orders are cached at two levels, the order and its lines. Both levels are
            ' cleared, including the delivery check-in, stock-return and analysis lists, so
            ' neither level keeps entries the other has dropped.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' Sales orders follow the same two-level pattern as purchase orders. Order-level
            ' caches such as dispatch, editor and report lists are cleared here, and line-level
            ' caches such as picking, pending, short quantity and analysis lists follow. Credit
            ' lines are cleared beside them.
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
            ' Stock take, stock target, supplier price, till reconciliation and WooCommerce export
            ' caches are cleared in the same pass. A single call therefore empties the caches
            ' behind counting, pricing and export lists as well.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            ' User, permission, role security, SQL user and unauthorised session caches are
            ' cleared along with the business data. The same call also empties the lists of
            ' pending password-reset, two-factor and verification emails.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' The last group covers scheduled jobs, error logs, SQL timeout lists and website
            ' actions. The method returns once it reaches the end of this group.
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
            ' This is the last Clear, so only a call that gets past every line above reaches it,
            ' and reaching it means every cache in the method was emptied.
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
