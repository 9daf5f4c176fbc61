' Expires cached data across the data layer in one pass. A single shared sub takes the
' CacheItemList of each listed data-layer type and passes it to the shared
' DAL.Helpers.Extensions.Clear helper, one type after another. The types cover bonded stock,
' clients, contact logs, event logs, stock movements, products, purchase and sales orders, stock
' takes, supplier prices, till reconciliations, users, permissions, sessions and scheduled jobs.
' The sweep therefore reaches well beyond the user type its namespace names. Partway through, it
' also raises the shared IsRefreshMenuCount flag. The class keeps no state of its own; it only
' touches lists reached through type names rather than instances, and that one flag.
Namespace DAL.Silos.DBUser_TwoFactorAuthenticatorEmailSent

''' <summary>
''' RENNONOR Cache Expiry
''' </summary>
''' <remarks></remarks>
Public Class CacheExpiry

  ''' <summary>
  ''' Takes no arguments and needs no instance, so any caller that has just changed data can run it
  ''' directly. The calls run strictly in sequence with no error handling, so an exception from any
  ''' Clear ends the sub at that point. For example, if the Client call throws, the bonded and
  ''' broking lists above it have already been passed to Clear, IsRefreshMenuCount stays as it was,
  ''' and nothing from Client_List onward is reached. A newly cached data-layer type is only covered
  ''' here once a line for it is added.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    ' Single-record types and their _List, _Search and _SimpleList companions each expose their
    ' own CacheItemList, so each one gets its own call. Passing BondedPickList here does nothing
    ' to BondedPickList_List through this code.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList)

    ' Names run alphabetically from the bonded types down to the export type before the separate
    ' user block. Placing a new line in that order keeps gaps and duplicates visible. A duplicated
    ' line would pass the same list to Clear a second time.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList)

    ' Raised right after the ContactLog_ActionCount list is passed to Clear and before the
    ' remaining contact log lists. Nothing in this sub ever sets the flag back to False, so
    ' whatever reads it is responsible for lowering it. If any of the calls above throws, the flag
    ' is not raised at all.
    Global.QUAVIRA.Common.Helpers.RENNONOR.IsRefreshMenuCount = True

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ContactLog_List.CacheItemList)

    ' DBUser_SimpleList sits here in alphabetical order, apart from the other user lists near the
    ' end. When adding or removing a user-related cache, both places need checking.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList)

    ' Event log lists expire at the same moment as the business data around them. Nothing here
    ' separates log caches from data caches.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_Sage.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList)

    ' The movement group covers current, location, retail, total and discontinued stock views.
    ' Each is its own list, and all are passed to Clear regardless of which stock view prompted
    ' the call, since the sub takes no parameter to choose among them.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickList_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList)

    ' Visual Basic identifiers are case-insensitive, so the lower-case v in
    ' ProductPrice_validImport binds to the same type however its declaration is cased.
    ' SupplierPrice_ValidImport further down uses the capital form.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList)

    ' Purchase order headers, credit lines and order lines are cleared as separate runs. Nothing
    ' in this sub passes a result from one call to the next, so reordering lines changes only
    ' which lists have already been passed to Clear when an exception stops the sub partway.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList)

    ' As with the import lists above, the odd casing in GridLIst is harmless because Visual Basic
    ' matches identifiers without regard to case.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.TillReconciliation_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList)

    ' From here the order leaves the alphabetical run and covers user, permission, SQL user,
    ' session, scheduled job and website action lists.
    ' DBUser_IsTwoFactorAuthenticatorEmailPending, the entry nearest the namespace name, is just
    ' one line among them. A caller running this sub for that purpose still expires every list
    ' above as well.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList)

    ' Permissions and Permissions_Web are separate lists, and both are passed to Clear in the same
    ' pass. Changing one without the other here would split their expiry.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList)


    ' The extra blank lines around the SQL user and session entries carry no meaning; these calls
    ' behave exactly like the ones above.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList)


    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList)


    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.UnauthorisedSession.CacheItemList)

    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList)

    ' Last call. After it the sub returns without reporting anything, so a caller can tell only
    ' that no exception escaped, not which lists were handled.
    DAL.Helpers.Extensions.Clear(Global.QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList)

  End Sub

End Class

End Namespace
