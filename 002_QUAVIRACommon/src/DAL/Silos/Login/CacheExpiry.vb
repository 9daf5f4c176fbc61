' Empties the in-memory caches of a fixed set of RENNONOR.DataLayer types by calling Clear on each
' type's shared CacheItemList, all from one parameterless shared method. The calls run strictly
' one after another, 144 of them, with a single flag assignment, RENNONOR.IsRefreshMenuCount =
' True, placed among the ContactLog clears. Because everything is shared, no instance is needed
' and one call affects every caller that reads these caches afterwards.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Login
''' <summary>
''' Holds no state of its own; its only member works on shared caches owned by the data-layer types.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Clears caches in source order with no try/catch, so an exception from any Clear skips every
    ''' line after it. For example, if ContactLog.CacheItemList.Clear() throws, IsRefreshMenuCount
    ''' is never set and nothing from ContactLog_ActionList onward is cleared. A type missing from
    ''' this list keeps its cache across the call, so a newly added cached type needs its own line
    ''' here.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' Each entity is cleared together with its _List, _Search or other variant types, because
        ' each variant has a separate CacheItemList that would otherwise still hold entries after
        ' its base type is emptied.
        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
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
        ' Client data spans many variant types, from Client itself through receipts, statements
        ' and their lists, and each one has to be cleared by name.
        RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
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
        ' The ContactLog clears surround the flag assignment below, so the flag is only set once
        ' ContactLog and ContactLog_ActionCount have been emptied without error.
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' The only line that sets state rather than clearing a list; it sits between two Clear
        ' calls, so a throw in any earlier line leaves it unset.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
        ' DBUser_SimpleList is cleared here and again separately with the user and security types
        ' further down, so moving either group does not change which caches this method empties.
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
        ' The Movement variants keep separate caches for current, location, retail, broking and
        ' total stock, and each is cleared by name.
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
        ' The Product variants each keep their own cache, including report, flag, label and client
        ' or sales-order keyed lists, so clearing Product alone would leave these populated.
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
        ' Purchase order headers and lines are cleared as two runs of types, one for orders and
        ' one for lines, each list, search and check-in variant included.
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
        ' Sales order headers, credit lines and lines, along with their report, dispatch, pick and
        ' analysis variants, are cleared together, so no cached sales view is left behind after
        ' the call.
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
        ' StockTake and StocktakeItem are cleared by these exact casings, which must match the
        ' data-layer type names.
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        ' Supplier balance and supplier price caches come next, including the valid and invalid
        ' import variants.
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
        ' TillReconciliation and WooCommerceExport_ProductBySKU are the last business types before
        ' the user and security caches.
        RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
        RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        ' Besides business data, the user, permission, role, session and two-factor device caches
        ' are emptied too, so the call also covers security-related cached values.
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        ' LoginSession, Permissions, Permissions_Web and the SQLUser checks are cleared in the
        ' same unguarded sequence, so they are only emptied when every earlier Clear succeeded.
        RENNONOR.DataLayer.LoginSession.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        RENNONOR.DataLayer.TwoFactorDevice.CacheItemList.Clear()
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        ' These two are the final calls; they only run if all 142 earlier Clear calls finished
        ' without throwing.
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

    End Sub

End Class
End Namespace
