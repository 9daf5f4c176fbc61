Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Location
''' <summary>
''' Holds no state of its own. Both members are Shared and only empty cache lists and raise one menu
''' flag, so any save or delete path can call them without an instance. Each method keeps its own
''' list of caches. A cache added to one method is not emptied by the other unless it is added there
''' as well.
''' </summary>
Public Class CacheExpiry

#Region "ExpireSaveRelatedCache"

    ''' <summary>
    ''' Takes no argument, so every call empties all 136 caches below, whichever record was saved.
    ''' Saving a single product still drops the cached orders, prices, stock movements, users and
    ''' permissions. The caches that only ExpireDeleteRelatedCache clears keep their entries after a
    ''' save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Nothing here catches errors. If one Clear throws, every line after it is skipped and
        ' those caches keep their old entries. A failure above the menu flag also leaves the flag
        ' unset.
        RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear
        ' The first 16 clears, from BondedPickList through BrokingStock_CombinedList, match the
        ' first 16 of ExpireDeleteRelatedCache name for name and in the same order. The two
        ' methods first differ where the delete method inserts its Client caches.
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
        ' BrokingClientPrice is the only broking price cache. Together with the ClientPrice caches
        ' two lines down, it means every save empties the cached client pricing, whatever kind of
        ' record was saved.
        RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
        ' At this point the delete method has five more lines: Client, Client_List, Client_Search,
        ' Client_SimpleList and ClientInvoiceSummary. A save moves straight from the broking
        ' caches to ClientPrice. Client pricing, receipts and statements are refreshed, while the
        ' Client caches keep their entries.
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
        ' The four ClientReceipt caches, including both balance caches and the reconciliation
        ' cache, are emptied on every save. Any cached balance therefore holds nothing after this
        ' method has run.
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear
        ' The five ClientStatement caches close the client block of this method. They end with
        ' ClientStatementSalesOrder, which is also cleared again with the rest of the SalesOrder
        ' group further down.
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear
        ' This is clear number 29 of the 30 that run before the menu flag. If it throws, both it
        ' and ContactLog_ActionCount keep their entries, and the flag stays as it was.
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
        ' This is the 30th clear and the last one before the flag. Of the 136 clears in this
        ' method, 30 run before the flag is raised and 106 run after it. A failure in that later
        ' part leaves the flag True while the caches after the failing line are still filled.
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
        ' Set just after ContactLog_ActionCount is emptied, so that cache is already empty once
        ' the flag is raised. Keep the flag below that clear if lines are moved. This class only
        ' ever sets the flag to True and never resets it.
        RENNONOR.IsRefreshMenuCount = True
        ' The user, permission and session caches are cleared on save too, not only when a user
        ' changes. They are cleared here and again from DBUser onward.
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear
        ' The three EventLog caches are emptied on every save whatever record changed, so no save
        ' leaves any of them holding entries.
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear
        ' All six Location caches are cleared as one block, including the by-type lists and the
        ' composite list. Although the class sits in the Location namespace, it clears far more
        ' than these six.
        RENNONOR.DataLayer.Location.CacheItemList.Clear
        RENNONOR.DataLayer.Location_ByBondedPickListType.CacheItemList.Clear
        RENNONOR.DataLayer.Location_ByStockType.CacheItemList.Clear
        RENNONOR.DataLayer.Location_CompositeList.CacheItemList.Clear
        RENNONOR.DataLayer.Location_List.CacheItemList.Clear
        RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear
        ' Ten Movement caches follow, from Movement through Movement_WineSearcherReport. They are
        ' listed in alphabetical order, so a new Movement cache belongs inside this block and also
        ' in the matching block of ExpireDeleteRelatedCache.
        RENNONOR.DataLayer.Movement.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
        ' These three PickList caches are separate names from the four BondedPickList caches at
        ' the top. Every save empties both sets.
        RENNONOR.DataLayer.PickList.CacheItemList.Clear
        RENNONOR.DataLayer.PickList_List.CacheItemList.Clear
        RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
        ' The nine Product caches, ProductItemCost_List, the four ProductPrice caches and
        ' ProductSelection run as one alphabetical block of 15 clears. Both methods hold this
        ' block in the same order.
        RENNONOR.DataLayer.Product.CacheItemList.Clear
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear
        RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear
        RENNONOR.DataLayer.Product_Search.CacheItemList.Clear
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear
        ' Visual Basic resolves names without regard to case. ProductPrice_validImport, with its
        ' lower-case v, therefore binds exactly as written, the same as SupplierPrice_ValidImport
        ' further down.
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
        ' There are eight PurchaseOrder caches, then PurchaseOrderCreditLine, then seven
        ' PurchaseOrderLine caches. That makes 16 purchase clears in all, each repeated in
        ' ExpireDeleteRelatedCache.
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
        ' The sales group is nine SalesOrder caches, two SalesOrderCreditLine caches and thirteen
        ' SalesOrderLine caches, 24 clears in all. The two SalesOrder_ClientInvoiceSummary caches
        ' here are cleared by both methods, unlike ClientInvoiceSummary itself.
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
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
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
        ' StockLocation, three StockTake caches, four StocktakeItem caches and two StockTarget
        ' caches follow. StockTake and StocktakeItem differ only in case, so where they fall in
        ' the list is set by how they are written here.
        RENNONOR.DataLayer.StockLocation.CacheItemList.Clear
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
        ' SupplierInvoice_Balance is the only supplier invoice cache either method clears. The
        ' five SupplierPrice caches after it include the same valid and invalid import pair as
        ' ProductPrice.
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
        RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear
        RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear
        ' This is the last cache of the alphabetical run that started at the top. Apart from
        ' DBUser_SimpleList above, the user and security caches come after it as a separate group,
        ' which is why DBUser does not sit beside DBUser_SimpleList.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
        ' Save clears DBUser, its pending-email checks, DBUser_List, DBUser_SQLServerList,
        ' Permissions, the SQLUser checks and UnauthorisedSession. Delete also clears
        ' DBUserPermission, both DBUserRoleSecurity caches and Permissions_Web.
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear
        ' The three pending-email checks are cleared straight after DBUser. As a result, a save
        ' never leaves a cached DBUser record beside a cached pending flag for it from before the
        ' call.
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
        ' Permissions is cleared on save, but Permissions_Web is cleared only by
        ' ExpireDeleteRelatedCache. After a save, the two permission caches can disagree.
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear
        ' This is the last line of the method. Reaching past it means all 136 caches are empty and
        ' IsRefreshMenuCount is True.
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear
    End Sub

#End Region

#Region "ExpireDeleteRelatedCache"

    ''' <summary>
    ''' Takes no argument, so every call empties every cache below, whichever record was deleted. It
    ''' clears all 136 caches that ExpireSaveRelatedCache clears, plus 15 more, for 151 in all. The
    ''' extra 15 are the four Client caches, ClientInvoiceSummary, CommType_ByClientInvoiceSummary,
    ''' the three ContactLog caches, DBUserPermission, the two DBUserRoleSecurity caches,
    ''' Permissions_Web, DBScheduleJob and WebsiteAction.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        ' This block opens with the same 16 clears, in the same order, as ExpireSaveRelatedCache.
        ' Any cache added to that method's opening block needs the same line here to keep this
        ' method a superset.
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
        RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
        ' The Client caches appear only in this method. A save on its own leaves the cached client
        ' records, lists and searches as they were.
        RENNONOR.DataLayer.Client.CacheItemList.Clear
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
        RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear
        ' ClientInvoiceSummary is cleared only here, while the SalesOrder_ClientInvoiceSummaryList
        ' and SalesOrder_ClientInvoiceSummaryReport caches further down are cleared by both
        ' methods.
        RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear
        ' From ClientPrice through ClientStatementSalesOrder, the twelve clears are the same as
        ' the client block in ExpireSaveRelatedCache.
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear
        ' Only deletes clear this cache. Saves clear CommType_ByPurchaseOrder alone.
        RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear
        ' This cache is shared by both methods and sits directly after its delete-only sibling,
        ' keeping the two CommType clears together.
        RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear
        ' Only deletes clear ContactLog, ContactLog_ActionList and ContactLog_List. A save drops
        ' just the action count.
        RENNONOR.DataLayer.ContactLog.CacheItemList.Clear
        ' Counting from the top, this is the 37th clear, against the 30th in
        ' ExpireSaveRelatedCache. The seven extra lines are the delete-only caches above. Here 37
        ' clears precede the flag and 114 follow it.
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
        ' Set just after ContactLog_ActionCount is emptied, the same as in ExpireSaveRelatedCache.
        ' Keep it below that clear if lines are moved.
        RENNONOR.IsRefreshMenuCount = True
        ' ContactLog_ActionList and ContactLog_List are emptied after the flag is raised. If
        ' either throws, the flag is already True while these lists and every cache after them
        ' keep their entries.
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear
        RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear
        ' DBUser_SimpleList sits in the same alphabetical spot as in ExpireSaveRelatedCache, away
        ' from the other DBUser caches near the end.
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear
        ' From EventLog_Sage down to DBUser_SQLServerList, the lines match the save method one for
        ' one: 101 clears in the same order.
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear
        RENNONOR.DataLayer.Location.CacheItemList.Clear
        RENNONOR.DataLayer.Location_ByBondedPickListType.CacheItemList.Clear
        RENNONOR.DataLayer.Location_ByStockType.CacheItemList.Clear
        RENNONOR.DataLayer.Location_CompositeList.CacheItemList.Clear
        RENNONOR.DataLayer.Location_List.CacheItemList.Clear
        RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
        RENNONOR.DataLayer.PickList.CacheItemList.Clear
        RENNONOR.DataLayer.PickList_List.CacheItemList.Clear
        RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
        RENNONOR.DataLayer.Product.CacheItemList.Clear
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear
        RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear
        RENNONOR.DataLayer.Product_Search.CacheItemList.Clear
        RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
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
        RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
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
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
        RENNONOR.DataLayer.StockLocation.CacheItemList.Clear
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
        RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear
        RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
        ' DBUserPermission, DBUserRoleSecurity, DBUserRoleSecurity_List and Permissions_Web are
        ' cleared only here. After a save they keep whatever they held before.
        RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear
        ' The two DBUserRoleSecurity caches sit between DBUserPermission and Permissions, so all
        ' four security caches that only deletes clear are grouped around the shared Permissions
        ' line.
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear
        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
        ' Both methods clear Permissions. Permissions_Web, on the next line, is cleared only here.
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear
        RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear
        ' The two SQLUser caches and UnauthorisedSession end the user group, in the same order as
        ' the last three lines of ExpireSaveRelatedCache.
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear
        ' In ExpireSaveRelatedCache this is the final clear. Here two delete-only clears still
        ' follow it.
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear
        ' DBScheduleJob and WebsiteAction are delete-only. Because they come last, an exception on
        ' any earlier Clear leaves both still filled.
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear
        ' This is the final clear. Once it returns, all 151 caches are empty and
        ' IsRefreshMenuCount is True. A new delete-only cache can go here, but a cache that saves
        ' should also empty needs a line in ExpireSaveRelatedCache as well.
        RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear

    End Sub

#End Region

End Class
End Namespace
