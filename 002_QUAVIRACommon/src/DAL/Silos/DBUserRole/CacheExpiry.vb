Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBUserRole

    ''' <summary>
    ''' The class holds no state of its own. Both subs only reach into lists and a flag under RENNONOR,
    ''' so they can be called without an instance.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        '''     Expire all related cache items that should be updated when any save methods are called
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Every list below is emptied whatever record was saved, so the next read of any
            ' cached query goes back to the database. A new cached query type has to be added here
            ' and in ExpireDeleteRelatedCache, or its screens keep showing results from before the
            ' save.
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
            ' No Try block surrounds these calls. If any Clear throws, the exception goes straight
            ' to whoever called this sub. Every list after the failing line stays as it was, and
            ' so does the menu flag if the failure comes before it is set.
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
            ' The sub takes no argument saying what was saved, so it cannot narrow the work to the
            ' affected type. The bonded purchase, sale, duty and summary lists are emptied on
            ' every save, even when none of their rows changed.
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
            ' The broking lists sit next to the bonded ones only because the entries run in name
            ' order. Being close in the list does not make two types related, and related types
            ' can end up far apart.
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
            ' ClientPrice, its list and the price-group list are cleared together. A cached price
            ' for a client is therefore never kept across a save while another price cache is
            ' refreshed.
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear
            ' ContactLog_ActionCount is the last clear before the flag, and sixteen clears come
            ' before it. If this call or any of those sixteen throws, IsRefreshMenuCount keeps its
            ' previous value even though some lists were already emptied.
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
            ' The menu-count flag is raised between the ContactLog_ActionCount and
            ' ContactLog_ActionList clears. Nothing in this class sets it back to False, so
            ' lowering it is left to whatever reads it.
            RENNONOR.IsRefreshMenuCount = True
            ' The rest of the contact-log lists follow the flag. Moving the flag further down
            ' would add more clears whose failure leaves it unset, and moving it up would remove
            ' some.
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear
            ' DBUser_SimpleList is placed here in the name-ordered data block, not with the other
            ' DBUser lists further down. Check both places before adding, removing or comparing a
            ' user-related entry.
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear
            ' The three event-log lists are emptied after every save. Any view built on them
            ' queries again after the next save, even a save with nothing to do with logging.
            RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear
            RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear
            RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear
            ' The ten Movement lists, from Movement down to the report list, go as one group.
            ' Current, location, retail, total and discontinued stock figures are all read again
            ' after a save or delete.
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
            ' PickListItem sits here, while BondedPickListItem and its list open the sub. Because
            ' the order follows type names, search the whole sub for a name rather than one area.
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
            ' The nine Product lists, covering single product, searches, flag, label and report
            ' lists, are emptied on every save. A cached product lookup never outlives a change to
            ' any table.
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
            ' The invalid and valid import lists for product prices are both cleared. Cached
            ' import results on both sides are read again after any save.
            RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
            RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear
            ' This name is written with a lower-case v, while SupplierPrice_ValidImport uses a
            ' capital. Visual Basic names are not case-sensitive, so the spelling here binds to
            ' the declared type however it is cased.
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
            ' The purchase-order entries cover recipients, credit lines, lines and their analysis,
            ' delivery, search and stock-return views. All of them are emptied together whatever
            ' the saved record was.
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
            ' The sales-order entries, from tasting notes through credit lines to the many line
            ' views, are cleared as a block. Dispatch, pick, pending and analysis results
            ' therefore come from the database after any save.
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear
            ' GridLIst differs in case from SalesOrderLine_GridList below. Visual Basic resolves
            ' both without regard to case, so each reaches its own declared type.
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
            ' StockTake and StocktakeItem differ only in the case of one letter in their prefix.
            ' They are still separate types with separate lists, since the rest of each name
            ' differs.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
            ' The stock target and supplier price lists follow. Like everything else here, they
            ' are cleared whether or not a target or supplier price was part of the save.
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
            ' VATRate is emptied on every save as well. Any rate read through its cache after this
            ' line comes from the database again.
            RENNONOR.DataLayer.VATRate.CacheItemList.Clear
            ' The export and import log lists close the data block. The access, config and
            ' schedule lists that follow are cleared on the same call, so a save pays for
            ' refilling all of them.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear
            ' The user, role, permission and SQL login lists are cleared as well, so a save to any
            ' table also drops cached access data, not just the cached data for the table that
            ' changed.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear
            ' The three pending-email lists for users are emptied along with the user record
            ' cache. A cached yes or no about a pending reset, verification or two-factor email is
            ' never reused after a save.
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
            ' The permission, role and role-security lists are all dropped. A role change is
            ' picked up on the next lookup, whichever table the save touched.
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRole.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRole_InvalidSQLRole.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRole_MissingSQLRole.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear
            ' The SQL login lists for invalid and missing users are cleared with the role lists
            ' for invalid and missing SQL roles above. Their cached results are therefore rebuilt
            ' together.
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear
            ' UnauthorisedSession is the last access entry. The delete sub keeps the same boundary
            ' before its config and schedule lists.
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear
            ' Config, schedule and error-log lists are included too, so they are re-read after a
            ' save even when only stock, order or price data changed.
            RENNONOR.DataLayer.Config.CacheItemList.Clear
            ' The update script list is cleared right after Config. Neither keeps a result from
            ' before the save.
            RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear
            ' The schedule, job and scheduler list caches are emptied as a set, so none of the
            ' three can be read back stale while the others are fresh.
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
            ' WebsiteAction ends the sub. It returns nothing and reports no count. If no exception
            ' was raised, all 117 lists have been cleared and IsRefreshMenuCount is True.
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear
        End Sub

        ''' <summary>
        '''     Expire all related cache items that should be updated when any delete methods are called
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' This is the same list as ExpireSaveRelatedCache, in the same order. When adding or
            ' removing a cached type, edit both subs and compare them entry by entry.
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
            ' This sub has no Try block either. An exception from any Clear stops it at that line
            ' and leaves the later lists, and possibly the flag, untouched.
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear
            ' Seventeen clears come before the flag here, the same as on the save path. That keeps
            ' both subs aligned entry for entry with ExpireSaveRelatedCache.
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
            ' As on the save path, the flag is raised here and never lowered. A delete and a save
            ' both ask for the menu counters to be refreshed.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear
            ' As in the save sub, DBUser_SimpleList is cleared here in the data block and not with
            ' the user lists further down.
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear
            RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear
            RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear
            ' Deleting any record empties all ten Movement lists. Stock figures that depended on
            ' the removed row are read again, and so are those that did not.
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
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
            ' Every Product list is emptied after a delete, so none of them keeps a result that
            ' was built before the row was removed.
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
            ' The lower-case v matches the save sub's spelling. Visual Basic ignores case in
            ' names, so this binds to the same type either way.
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
            ' The purchase-order and sales-order lists are cleared in the same order as on the
            ' save path. Compare them line by line when editing.
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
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
            ' The stock take, stock target and supplier price lists follow. Each is cleared after
            ' a delete regardless of which table lost a row.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
            RENNONOR.DataLayer.VATRate.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear
            ' The data block ends here, just as in the save sub, and the access lists come next.
            RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear
            ' Clearing the user and permission lists after a delete means a removed user, role or
            ' permission is not served from cache on the next lookup.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear
            ' The pending-email lists are cleared so that a deleted user's cached email status
            ' cannot be returned from cache.
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
            ' DBUserPermission and DBUserRole go next, so a removed permission or role stops
            ' showing up in cached lookups.
            RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRole.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRole_InvalidSQLRole.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRole_MissingSQLRole.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear
            ' This list is cleared on delete and on save, so full-access answers are re-read
            ' after either.
            RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear
            RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear
            RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear
            ' The invalid and missing SQL login lists are cleared after a delete, matching the
            ' save path.
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear
            ' The config and schedule part of the list begins at Config, at the same point as in
            ' the save sub.
            RENNONOR.DataLayer.Config.CacheItemList.Clear
            RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear
            ' The two SQL timeout error-log lists are emptied on delete as well as save.
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
            ' WebsiteAction is the last entry here too. With no exception, 117 lists are empty and
            ' the flag is True, exactly as after ExpireSaveRelatedCache.
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear
        End Sub

    End Class

End Namespace
