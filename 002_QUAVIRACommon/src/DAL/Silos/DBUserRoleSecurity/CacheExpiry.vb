' Invalidates the in-memory read caches that hang off RENNONOR.DataLayer, so data read after a
' save is fetched again instead of being served from a list filled before the save. The single
' shared sub holds no state of its own; all the state it touches lives on RENNONOR and its
' DataLayer. The calls run top to bottom in three With blocks: business records, then users and
' security, then configuration and scheduling. Its only other effect is setting
' RENNONOR.IsRefreshMenuCount partway through the first block.
Imports QUAVIRA.Common.DAL.Helpers.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBUserRoleSecurity
    ''' <summary>
    ''' Has no instance members, so it is used only through the shared ExpireSaveRelatedCache.
    ''' </summary>
    Public Class CacheExpiry


        ''' <summary>
        ''' Empties every cached list on RENNONOR.DataLayer; nothing is reloaded here, and each list
        ''' refills on its next read. Any new cached list added to the data layer must also be
        ''' cleared here, or reads after a save keep returning the old rows. The clears run in
        ''' sequence with no error handling, so if any member is Nothing the sub stops there and
        ''' every list after it keeps its old contents.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' Business-record caches, sorted alphabetically by entity name. One entity often has
            ' several cached views (base, _List, _Search, _SimpleList, report variants), and each
            ' view is cleared by its own call. When a view is added for an entity, put its line
            ' beside its siblings so the sorted grouping still shows at a glance what is covered.
            With RENNONOR.DataLayer
                .BondedPickList.CacheItemList.Clear()
                .BondedPickList_List.CacheItemList.Clear()
                .BondedPickListItem.CacheItemList.Clear()
                .BondedPickListItem_List.CacheItemList.Clear()
                .BondedStockPurchaseDetails.CacheItemList.Clear()
                .BondedStockPurchaseDutyDetails.CacheItemList.Clear()
                .BondedStockSaleDetails.CacheItemList.Clear()
                .BondedStockSaleDutyDetails.CacheItemList.Clear()
                .BondedStockSaleSummary.CacheItemList.Clear()
                .BondedStockSaleSummary_Search.CacheItemList.Clear()
                .BondedStockSummary.CacheItemList.Clear()

                .BrokingBondedStock.CacheItemList.Clear()
                .BrokingClientPrice.CacheItemList.Clear()
                .BrokingStock_CombinedList.CacheItemList.Clear()

                ' Client caches include statement, receipt and invoice-summary views. A save that
                ' touches only receipts or statements is still covered, because the whole client
                ' group is cleared rather than just the views a particular save affected.
                .Client.CacheItemList.Clear()
                .Client_List.CacheItemList.Clear()
                .Client_Search.CacheItemList.Clear()
                .Client_SimpleList.CacheItemList.Clear()
                .ClientInvoiceSummary.CacheItemList.Clear()
                .ClientPrice.CacheItemList.Clear()
                .ClientPrice_List.CacheItemList.Clear()
                .ClientPriceGroupPrice.CacheItemList.Clear()
                .ClientReceipt.CacheItemList.Clear()
                .ClientReceipt_Balance.CacheItemList.Clear()
                .ClientReceipt_BalanceList.CacheItemList.Clear()
                .ClientReceiptReconciliation.CacheItemList.Clear()
                .ClientStatement.CacheItemList.Clear()
                .ClientStatement_EmailList.CacheItemList.Clear()
                .ClientStatement_List.CacheItemList.Clear()
                .ClientStatementReceipt.CacheItemList.Clear()
                .ClientStatementSalesOrder.CacheItemList.Clear()

                .CommType_ByClientInvoiceSummary.CacheItemList.Clear()
                .CommType_ByPurchaseOrder.CacheItemList.Clear()

                .ContactLog.CacheItemList.Clear()
                .ContactLog_ActionCount.CacheItemList.Clear()
                ' This is written as RENNONOR.IsRefreshMenuCount rather than with a leading dot,
                ' because the flag belongs to RENNONOR and not to DataLayer. It is set right after the
                ' action-count cache is cleared, so the menu counts are rebuilt from reloaded
                ' data. It is set on every call, even if no contact log changed.
                RENNONOR.IsRefreshMenuCount = True
                ' The remaining contact-log views are cleared after the flag is set. By the time
                ' the sub returns, the action count and these lists are all empty and the flag is
                ' True.
                .ContactLog_ActionList.CacheItemList.Clear()
                .ContactLog_List.CacheItemList.Clear()


                ' DBUser_SimpleList is cleared in this first block, while the other DBUser lists
                ' are cleared in the second block. Look in both places when checking which user
                ' caches are covered.
                .DBUser_SimpleList.CacheItemList.Clear()

                ' Event-log lists for the Sage and WooCommerce syncs are emptied on every call,
                ' not only when a sync has run.
                .EventLog_Sage.CacheItemList.Clear()
                .EventLog_WooCommerce.CacheItemList.Clear()
                .EventLog_WooCommerceFullSync.CacheItemList.Clear()

                ' Stock-level views over movements. A save that changes stock needs all of them
                ' emptied together. Otherwise one screen can show the new quantity while another
                ' still shows the old one.
                .Movement.CacheItemList.Clear()
                .Movement_BrokingStock.CacheItemList.Clear()
                .Movement_CurrentStock.CacheItemList.Clear()
                .Movement_CurrentStock_Editor.CacheItemList.Clear()
                .Movement_DiscontinuationStock.CacheItemList.Clear()
                .Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
                .Movement_LocationStockList.CacheItemList.Clear()
                .Movement_RetailStock.CacheItemList.Clear()
                .Movement_TotalStockList.CacheItemList.Clear()
                .Movement_WineSearcherReport.CacheItemList.Clear()

                .PickList.CacheItemList.Clear()
                .PickList_List.CacheItemList.Clear()
                .PickListItem.CacheItemList.Clear()

                .Product.CacheItemList.Clear()
                .Product_AgedStockReport.CacheItemList.Clear()
                .Product_ByClientID.CacheItemList.Clear()
                .Product_BySalesOrder.CacheItemList.Clear()
                .Product_FlagList.CacheItemList.Clear()
                .Product_LabelList.CacheItemList.Clear()
                .Product_List.CacheItemList.Clear()
                .Product_Search.CacheItemList.Clear()
                .Product_SimpleList.CacheItemList.Clear()

                .ProductItemCost_List.CacheItemList.Clear()

                .ProductPrice.CacheItemList.Clear()
                ' Price-import lists are emptied as well, here and for supplier prices further
                ' down. Any held valid or invalid import results are dropped by a save and read
                ' again on next use.
                .ProductPrice_InvalidImport.CacheItemList.Clear()
                .ProductPrice_List.CacheItemList.Clear()
                .ProductPrice_validImport.CacheItemList.Clear()

                .ProductSelection.CacheItemList.Clear()

                .PurchaseOrder.CacheItemList.Clear()
                .PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
                .PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
                .PurchaseOrder_List.CacheItemList.Clear()
                .PurchaseOrder_RecipientList.CacheItemList.Clear()
                .PurchaseOrder_Search.CacheItemList.Clear()
                .PurchaseOrder_StockReturnList.CacheItemList.Clear()
                .PurchaseOrder_Unallocated.CacheItemList.Clear()

                .PurchaseOrderCreditLine.CacheItemList.Clear()

                .PurchaseOrderLine.CacheItemList.Clear()
                .PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
                .PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
                .PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
                .PurchaseOrderLine_List.CacheItemList.Clear()
                .PurchaseOrderLine_Search.CacheItemList.Clear()
                .PurchaseOrderLine_StockReturnList.CacheItemList.Clear()

                ' Sales-order caches cover editor, dispatch, invoice and report views. Clearing
                ' all of them keeps those screens consistent after an order or its lines are
                ' saved.
                .SalesOrder.CacheItemList.Clear()
                .SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
                .SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
                .SalesOrder_DispatchList.CacheItemList.Clear()
                .SalesOrder_Editor.CacheItemList.Clear()
                .SalesOrder_InvoiceReport.CacheItemList.Clear()
                .SalesOrder_List.CacheItemList.Clear()
                .SalesOrder_Report.CacheItemList.Clear()
                .SalesOrder_TastingNotes.CacheItemList.Clear()

                .SalesOrderCreditLine.CacheItemList.Clear()
                .SalesOrderCreditLine_GridLIst.CacheItemList.Clear()

                .SalesOrderLine.CacheItemList.Clear()
                .SalesOrderLine_DispatchList.CacheItemList.Clear()
                .SalesOrderLine_GridList.CacheItemList.Clear()
                .SalesOrderLine_List.CacheItemList.Clear()
                .SalesOrderLine_LookUpInfo.CacheItemList.Clear()
                .SalesOrderLine_PendingList.CacheItemList.Clear()
                .SalesOrderLine_PickList.CacheItemList.Clear()
                .SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
                .SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
                .SalesOrderLine_Search.CacheItemList.Clear()
                .SalesOrderLine_ShortQty.CacheItemList.Clear()
                .SalesOrderLine_TradingComparison.CacheItemList.Clear()
                .SalesOrderLine_VCISList.CacheItemList.Clear()

                .StockTake.CacheItemList.Clear()
                .StockTake_List.CacheItemList.Clear()

                .StocktakeItem.CacheItemList.Clear()
                .StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
                .StocktakeItem_List.CacheItemList.Clear()
                .StocktakeItem_Totals.CacheItemList.Clear()

                .StockTarget.CacheItemList.Clear()
                .StockTarget_List.CacheItemList.Clear()

                .SupplierInvoice_Balance.CacheItemList.Clear()

                .SupplierPrice.CacheItemList.Clear()
                .SupplierPrice_InvalidImport.CacheItemList.Clear()
                .SupplierPrice_List.CacheItemList.Clear()
                .SupplierPrice_SimpleList.CacheItemList.Clear()       'This is the cache used for dropdown lists
                .SupplierPrice_ValidImport.CacheItemList.Clear()

                .TillReconciliation.CacheItemList.Clear()
                .TillReconciliation_List.CacheItemList.Clear()

                .VATRate.CacheItemList.Clear()

                .WooCommerceExport_ProductBySKU.CacheItemList.Clear()

                .WooCommerceImport_Log.CacheItemList.Clear()
                .WooCommerceImport_LogList.CacheItemList.Clear()
            End With

            ' User and security caches. Clearing DBUserRoleSecurity, its IsFullAccess result and
            ' both permission lists means the next permission check reads role rights again, so a
            ' changed role takes effect without a restart. The pending reset, two-factor and
            ' verify email flags are reloaded the same way.
            With RENNONOR.DataLayer
                .DBUser.CacheItemList.Clear()
                .DBUser_ByUserName.CacheItemList.Clear()
                .DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
                .DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
                .DBUser_IsVerifyEmailPending.CacheItemList.Clear()
                .DBUser_List.CacheItemList.Clear()
                .DBUser_SQLServerList.CacheItemList.Clear()

                .DBUserPermission.CacheItemList.Clear()

                .DBUserRoleSecurity.CacheItemList.Clear()
                .DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
                .DBUserRoleSecurity_List.CacheItemList.Clear()

                .Permissions.CacheItemList.Clear()
                .Permissions_Web.CacheItemList.Clear()

                ' SQLUser_Invalid and SQLUser_Missing are cached results. Clearing them makes the
                ' next read build them again from current data.
                .SQLUser_Invalid.CacheItemList.Clear()
                .SQLUser_Missing.CacheItemList.Clear()

                .UnauthorisedSession.CacheItemList.Clear()
            End With

            ' Configuration, scheduler, error-log and website-action caches. Splitting the calls
            ' into three With blocks only groups them; the same clears would run in the same order
            ' inside one block.
            With RENNONOR.DataLayer

                .Config.CacheItemList.Clear()
                .Config_UpdateScript.CacheItemList.Clear()

                .DBSchedule.CacheItemList.Clear()
                .DBScheduleJob.CacheItemList.Clear()
                .DBScheduler_List.CacheItemList.Clear()

                ' SQL-timeout error-log lists, including the cached alert text, are rebuilt on
                ' their next read. An alert shown after the save therefore reflects the current
                ' log rather than the one held before.
                .ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
                .ErrorLog_SQLTimeoutList.CacheItemList.Clear()

                .WebsiteAction.CacheItemList.Clear()
            End With

        End Sub
    End Class

End Namespace
