Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_VerifyEmailSent
    ''' <summary>
    ''' Holds the one routine that empties the data layer's shared caches. A DataLayer type with a
    ''' CacheItemList that is not listed here keeps serving its old rows after an expiry.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties every listed cache one call after another, with no lock spanning the calls and
        ''' no error handling. If a Clear throws, the exception reaches the caller and every list
        ''' after it keeps its entries. A read made while this runs can mix reloaded rows with rows
        ''' still cached.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Nothing in this method reads a cache, so the clears can be reordered freely. The
            ' only exception is the menu flag, which must stay after the ContactLog_ActionCount
            ' clear.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            ' Each CacheItemList is reached through its type name rather than an instance, so one
            ' call here affects every caller in the process that reads that type. The _List type
            ' gets its own call, and nothing in this method relies on clearing BondedPickList also
            ' reaching its list view.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            ' The purchase and sale detail types, each with a duty variant, take four separate
            ' calls. A new variant added beside them needs a call of its own, because this method
            ' clears only the types it names.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            ' BondedStockSaleSummary and its _Search view are cleared in adjacent calls, so the
            ' time between clearing the summary and clearing its search is as short as this
            ' sequence allows.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            ' Broking types come between the bonded and client groups only because the block runs
            ' in name order, from BondedPickList down to WooCommerceExport_ProductBySKU. A new
            ' DataLayer type can be slotted in by its name.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Client and its three views (_List, _Search and _SimpleList) are cleared in four
            ' consecutive calls. All four are done before any of the invoice, price, receipt and
            ' statement types that follow.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            ' ClientStatement is followed by its email, list, receipt and sales order views, five
            ' calls in all, ending at ClientStatementSalesOrder.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            ' Although their names point at ClientInvoiceSummary and PurchaseOrder, the two
            ' CommType lists are cleared by calls of their own. Clearing those record types
            ' elsewhere in this method does not stand in for these calls.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' ContactLog starts the group that straddles the menu flag. ContactLog and
            ' ContactLog_ActionCount are cleared before the flag is raised, and
            ' ContactLog_ActionList and ContactLog_List after it.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            ' ContactLog_ActionCount is the 35th clear, counting from BondedPickList, and the last
            ' one made before IsRefreshMenuCount is set. Nothing in this method sets the flag back
            ' to False, so once raised it stays True until other code lowers it.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' This only raises the flag; the menu counts are rebuilt wherever the flag is read. It
            ' comes right after ContactLog_ActionCount is cleared, so that count list is already
            ' empty when the flag goes up. If any earlier Clear throws, the flag is left as it
            ' was.
            QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' Worked case: suppose this call throws. The flag is already True, and the 106 clears
            ' after this one, out of 142 in the method, never run. The flag then stands raised
            ' while ContactLog_List and everything below it keep their entries.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            ' DBUser_SimpleList is cleared here, in name order with the business lists, and not in
            ' the user block further down. A change made only to that block would leave this list
            ' out.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            ' The three EventLog lists, for Sage, WooCommerce and the WooCommerce full sync, are
            ' cleared one after another, each by its own call.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
            ' Movement and its nine views, through Movement_WineSearcherReport, make ten
            ' consecutive calls. A new Movement view belongs in this run, placed by name.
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
            ' PickList, PickList_List and PickListItem follow the bonded pick list types: a
            ' record, its list and an item type, each cleared by its own call.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            ' The single record, its list, search and simple list views are all emptied together.
            ' A cached search result therefore cannot outlive the record it shows.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList.Clear()
            ' Product_AgedStockReport is the second of nine consecutive Product calls. They run
            ' through Product_SimpleList and include the per-client and per-sales-order views.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
            ' ProductItemCost_List comes first here. ProductPrice then follows with its list and
            ' its two import lists, and ProductSelection closes the product calls before the
            ' purchase orders begin.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            ' PurchaseOrder and its seven views make eight calls. The credit line type and seven
            ' PurchaseOrderLine calls follow, sixteen in total through
            ' PurchaseOrderLine_StockReturnList.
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
            ' The sales order group makes 24 calls from SalesOrder to SalesOrderLine_VCISList:
            ' nine SalesOrder calls, two credit line calls and thirteen SalesOrderLine calls.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            ' Visual Basic matches identifiers without regard to case.
            ' SalesOrderCreditLine_GridLIst, ProductPrice_validImport and the StockTake and
            ' StocktakeItem names therefore resolve whatever casing the declared types use.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            ' SalesOrderLine_SalesAnalysis_EMailAddress is a separate type from
            ' SalesOrderLine_SalesAnalysis and is cleared by its own call.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            ' StockTake and its list come first, then four StocktakeItem calls, then StockTarget
            ' and its list. That is eight calls in all.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            ' SupplierInvoice_Balance is the only supplier invoice type named in this method. The
            ' five SupplierPrice calls follow it, including both import lists.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' TillReconciliation and its list are cleared in two adjacent calls, just ahead of the
            ' last business type.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
            ' WooCommerceExport_ProductBySKU is the 126th and last business clear. After it the
            ' user block makes 14 calls and the maintenance block 2, for 142 in this method.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

            'User data
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            ' User and security lists are expired along with the business data. Permissions, roles
            ' and the pending email flags are read afresh on the next access, just like stock and
            ' sales.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            ' The three pending email types hold separate caches and take three separate calls,
            ' right after DBUser. DBUser_IsVerifyEmailPending is the last of the three.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            ' DBUser_List and DBUser_SQLServerList are cleared here. DBUser_SimpleList was already
            ' cleared in the business block, so the three user list views are not cleared side by
            ' side.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' DBUserPermission, the two role security types and the two Permissions types make
            ' five consecutive calls, so each permission view named here is cleared in the same
            ' expiry.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
            ' SQLUser_Invalid and SQLUser_Missing are two types with a call each. They are cleared
            ' after the permission lists and before UnauthorisedSession.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            ' UnauthorisedSession is the last of the 14 user calls. After it only DBScheduleJob
            ' and WebsiteAction are cleared, and the method returns with no value and no record of
            ' which lists it reached.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

            'Maintenance Data.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            ' Scheduled jobs and website actions are reloaded too. A schedule change made
            ' elsewhere shows on the next read after an expiry.
            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
