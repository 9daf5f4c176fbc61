' Empties, in one fixed sequence, the cached item lists held under RENNONOR.DataLayer whose names
' cover bonded stock, movements, products, prices, purchase and sales orders, stocktakes, supplier
' prices, users, permissions, configuration, scheduling and logs, and sets
' RENNONOR.IsRefreshMenuCount to True. The single shared method keeps no state of its own.
' API.Execute calls it from its Finally block, so every run of that stored procedure, whether it
' succeeds or fails, ends with these caches dropped.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Config_AzureLevelElevatedDateTime
    ''' <summary>
    ''' Has no fields and no instance members; it only holds the shared expiry method below.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Each list is cleared by a direct call with no error handling. An exception from any
        ''' Clear stops the sequence, and the later lists, and the menu flag if it has not been
        ''' reached yet, keep their state. That exception then escapes from the caller's Finally
        ''' block. A cache that is not listed here keeps its entries after the process runs, so a
        ''' new cache that depends on this process's data needs its own line.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' The lists are cleared one at a time. Between two calls, some caches are already
            ' empty while others still hold their old items, and code reading caches at the same
            ' moment can see that mix.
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
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Set right after the action-count cache is cleared and before the remaining contact
            ' log lists. It is the only statement here that sets state rather than clearing a
            ' list, and it is set to True on every call with no condition.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
            ' All Movement variants are cleared as a group. Leaving one out would let it keep
            ' entries from before the process while its siblings start empty.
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
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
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
            ' Purchase order caches, covering lines, credit lines, delivery, analysis, search and
            ' stock return variants, are cleared together.
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' Sales order line caches are cleared in bulk, including the pick, dispatch, pending,
            ' analysis and search variants.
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
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.VATRate.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()
            ' User, permission, SQL login and session caches follow. From here on, a lookup
            ' through those lists begins from an empty list unless something refills it.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' Config and scheduler caches are cleared near the end, so an exception from any
            ' earlier Clear leaves these with their old entries.
            RENNONOR.DataLayer.Config.CacheItemList.Clear()
            RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
            RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
            RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
            ' This is the last list cleared. The method returns nothing and does not report which
            ' lists held items.
            RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
