' Empties the shared in-memory cache list of each RENNONOR.DataLayer class that the method names,
' and sets the RENNONOR.IsRefreshMenuCount flag, all in one shared call with no arguments. The
' classes cover bonded and broking stock, prices, contact logs, event logs, stock movements,
' products, purchase and sales order lines, stocktakes, suppliers, WooCommerce data, users and
' permissions, configuration, schedules and error logs. The only state involved is those shared
' lists and the flag. Any caller can invoke it at any time, with no setup first.
Imports QUAVIRA.Common.DAL.Helpers.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Config_IsSecurityRefresh
''' <summary>
''' Holds no instance state and is only a container for the shared method below, so callers use it
''' without creating an instance.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Runs the Clear calls one after another with no Try block, so an exception from any single
    ''' list stops the method. Every list after that point stays filled, and the flag is left unset
    ''' if the failure comes before it. Adding a new cached data-layer class means adding its Clear
    ''' call here, or its entries will survive this refresh.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' This first group empties the bonded stock, broking, client price, contact log and user
        ' simple-list caches, and the Sage and WooCommerce event log caches.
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
        ' Set straight after the ContactLog_ActionCount cache is emptied, so the emptied action
        ' counts and the raised flag go together in one call. The method only ever assigns True
        ' and never resets the flag, so clearing it is left to other code.
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()

        ' Empties the movement caches, covering current, retail, broking, discontinued and
        ' location stock, duty-paid and total stock lists, and the stock report list.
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

        ' Empties the product caches, including product searches, lists and labels, and the
        ' product price import lists split into valid and invalid entries.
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

        ' Empties the purchase order caches: order lines, credit lines, recipients, and the
        ' delivery, check-in, analysis and stock-return line lists.
        RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()

        ' Empties the sales order caches, covering tasting notes, credit lines and the many line
        ' views used for dispatch, picking, pending and short quantities, searches, analysis and
        ' trading comparison.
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

        ' Empties the stocktake, stock target and supplier price caches, including the supplier
        ' price import lists split into valid and invalid entries.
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
        ' The VAT rate cache and the WooCommerce export and import log caches are cleared in the
        ' same pass as the stock and price lists above.
        RENNONOR.DataLayer.VATRate.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()

        ' From here the method also empties caches that are not order or stock data: users,
        ' pending email checks, SQL server user lists, permissions, invalid or missing SQL users
        ' and unauthorised sessions.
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
        ' Configuration and its update script caches are emptied together with the schedule,
        ' schedule job and scheduler list caches.
        RENNONOR.DataLayer.Config.CacheItemList.Clear()
        RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
        RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
        ' The website action cache is the last one cleared, so it is reached only if every earlier
        ' Clear call completed without an exception.
        RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
    End Sub
End Class
End Namespace
