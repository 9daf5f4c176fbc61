' Empties the CacheItemList of each RENNONOR.DataLayer type named below in one fixed sequence, and
' sets RENNONOR.IsRefreshMenuCount partway through. One shared, parameterless routine does all the
' work. It takes no input, returns nothing and has no branches, so every call runs the same steps
' from top to bottom. The cache lists are reached through qualified names, not through any object
' held here. There is no error handling, so if any Clear throws, the routine stops and every list
' after that point keeps its entries.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBUser_ForcedLogOutDateTime

''' <summary>
''' Declares no fields or constructor and keeps no state between calls; callers use it only through
''' its shared method.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Checks no condition and takes no arguments, so a call cannot narrow the set of caches it
    ''' resets. Resetting fewer lists would need a separate routine.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        '*** BondedPickList

        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear

        ' Each data area is usually cleared as an item cache plus its _List, _Search or similar
        ' companions. Clearing only one of them would leave the companion holding entries from
        ' before the call.
        RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear

        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear

        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear


        '*** BondedStockPurchaseDetailsItem_List

        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear

        ' Nothing here enumerates caches automatically. A new cache type gets cleared only if its
        ' own Clear line is added, for example beside these duty details.
        RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear


        '*** BondedStockSaleDetailsItem_List

        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear

        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear

        '*** BondedStockSummaryItem

        RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear

        ' Search-result caches are named one by one like every other cache; no name pattern
        ' selects them.
        RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear


        '*** BondedStockSalesSummary***
        RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear


        '*** BrokingBondedStockItem_Editor ***

        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear


        '*** BrokingClientPriceItem_Editor
        RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear


        '*** BrokingStockItem_CombinedList_Lookup
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear

        '*** Client***

        RENNONOR.DataLayer.Client.CacheItemList.Clear

        ' The order among the Client item, list and search caches has no effect in the shown code,
        ' because no step reads a cache after another step clears it.
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear

        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear


        '*** ClientPriceItem_Editor ***

        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear

        ' ClientInvoiceSummary is cleared in this block, apart from the SalesOrder invoice summary
        ' caches further down. Both must stay in the sequence for every invoice summary to be
        ' emptied.
        RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear


        '*** Product/ClientID_List **
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear


        '*** Product/ClientID_List **
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear

        ' ClientPriceGroupPrice is cleared together with the ClientPrice item and list caches.
        RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear


        '*** ClientReceiptItem
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear

        '*** ClientReceiptItem_BalanceList ***
        RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear

        RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear


        '*** ClientReceiptReconciliationItem ***

        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear

        ' The ClientStatement caches for the statement itself, its email list, list, receipts and
        ' sales orders are cleared in turn. Omitting any one would leave its entries in place.
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear

        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear

        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear

        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear

        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear


        '*** CommTypeSummary_Item ***

        RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear

        ' CommType caches are cleared per source, with one for invoice summaries and one for
        ' purchase orders.
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear

        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear

        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear

        ' The flag is set only after the ContactLog_ActionCount cache has been cleared without an
        ' exception. For example, if Client_List's Clear threw, the flag would keep its earlier
        ' value and no list from here down would be cleared. It is set to True on every run and
        ' never set back to False here.
        RENNONOR.IsRefreshMenuCount = True

        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear

        RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear


        '*** DBUserItem
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear


        ' The event log caches are emptied in the same pass as the business data. Each log source
        ' has its own line.
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear

        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear

        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear


        '*** Movement_Item_Editor
        RENNONOR.DataLayer.Movement.CacheItemList.Clear


        '*** StockTotal_List
        RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear

        '*** StockTotal_List
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear

        '*** StockTotal_List
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear

        '*** StockTotal
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear

        '*** Movement_LocationStock_DutyPaidList
        RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear

        '*** Movement_LocationStockList
        RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear


        ' Each Movement variant is cleared through its own qualified name, in addition to the
        ' Movement cache above.
        RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear


        '*** Movement_TotalStockList
        RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear

        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear


        '*** PickListItem
        RENNONOR.DataLayer.PickList.CacheItemList.Clear

        RENNONOR.DataLayer.PickList_List.CacheItemList.Clear

        RENNONOR.DataLayer.PickListItem.CacheItemList.Clear

        '*** ProductItem
        RENNONOR.DataLayer.Product.CacheItemList.Clear

        ' Report-style caches such as the aged stock report are cleared along with the Product
        ' item and list caches.
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear

        '*** Product/ClientID_List
        RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear

        '*** Product/BySalesOrder_List
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear

        '*** Product/*_S3Select
        RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear

        '*** Product/*_S3Select
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear

        '*** Product/*_List
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear

        '*** Product/*_Search
        RENNONOR.DataLayer.Product_Search.CacheItemList.Clear


        '*** Product_SimpleList
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear

        '*** ProductItemCost_List
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear

        ' Both the valid and invalid import caches are cleared, so neither side of a price import
        ' keeps entries after this call.
        RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear

        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear

        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear

        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear

        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear


        '*** PurchaseOrderItem ***
        RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear

        ' Every PurchaseOrder view, from delivery check-in to stock returns and unallocated
        ' orders, is named separately. A new view needs its own line.
        RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear


        '*** PurchaseOrderCreditLineItem ***
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear

        '*** PurchaseOrderLineItem ***
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear

        ' The PurchaseOrderLine caches follow the PurchaseOrder ones, but no step depends on that
        ' order.
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear

        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear


        '*** SalesOrderItem_Editor **
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear

        '*** SalesOrderItem_InvoiceSummary_List ***
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear

        '*** SalesOrderLineItem_InvoiceSummary_Report ***
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear

        '*** SalesOrderItem_List ***
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear

        ' The SalesOrder editor, report and tasting-notes caches are cleared after the list and
        ' summary caches above. The sequence here is only grouping.
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear

        '*** SalesOrderCreditLineItem ***
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear

        '*** SalesOrderLineItem_Editor **
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear

        ' Every SalesOrderLine view cache is listed after the SalesOrderLine item cache, from
        ' dispatch and grid lists through pending and pick lists.
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear

        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear

        '*** SalesOrderLineItem_Analysis ***
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear

        ' The email-address variant of the sales analysis cache is cleared next to the analysis
        ' cache itself.
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear

        'SalesOrderLineItem_Search() 
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear


        '*** SalesOrderLineItem_ShortQty ***
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear

        '*** SalesOrderLineItem_Analysis ***
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear


        '*** SalesOrderLineItem_List_WMS ***
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear

        '*** StockTake_Item_Editor **
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear

        '*** StockTake_Item_List **
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear

        '*** StocktakeItem_Item_Editor
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear

        ' The stocktake correction, list and totals caches are cleared after the StocktakeItem
        ' cache.
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear

        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear

        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear


        '*** StockTargetItem ***
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear

        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear

        '*** SupplierInvoice_Balance **
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear

        '*** *** SupplierPrice_List ***
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear

        ' As with ProductPrice, SupplierPrice clears both the invalid and valid import caches
        ' together with the item and list caches.
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear

        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear

        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear

        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear

        '*** TillReconciliation Item ***
        RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear


        '*** TillReconciliaton List ***
        RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear

        ' The WooCommerce export lookup sits outside any labelled group but runs as part of the
        ' same unconditional sequence.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear

        '*** *** DBUser Item ***
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear

        ' The DBUser pending-email caches are cleared in the same block as the DBUser item cache,
        ' so a call resets all of them together.
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear

        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear

        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear

        '*** DBUser List ***
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear

        ' The SQL Server user list is cleared with DBUser_List. The SQLUser_Invalid and
        ' SQLUser_Missing caches are cleared separately further down.
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear


        '*** *** DBUserPermission ***
        RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear

        '*** DBUserRoleSecurity ***
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear


        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear

        ' Both the Permissions and Permissions_Web caches are cleared after the role security
        ' caches.
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear

        RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear

        '*** SQLUserLib ***

        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear

        ' Each SQLUser cache has its own line, and the UnauthorisedSession cache follows them.
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear

        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear


        ' Apart from the menu flag set midway, no step reads state that another step sets. A new
        ' cache line can go anywhere in the sequence.
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear

        ' This is the last list cleared. It is reached only when every Clear above has returned
        ' without throwing.
        RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear

    End Sub

End Class

End Namespace
