' Empties a fixed set of cached lists held on RENNONOR.DataLayer and sets
' RENNONOR.IsRefreshMenuCount, so the next reads do not return rows cached before a change. The
' two shared subs take no arguments, return nothing and keep no state of their own; a caller picks
' one by the kind of change, save or delete. Both clear the same 81 lists in the same order and
' set the flag at the same point, so at present they behave identically. Nothing here reloads any
' data.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.StockLocation

''' <summary>
''' Shared helpers with no state of their own. They empty the cached lists on RENNONOR.DataLayer so that
''' screens read current data after a change, rather than rows cached before it.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Empties all 81 lists with no filter by record or table. A save of any single row therefore
    ''' also empties lists that hold unrelated rows, and the next read of each list finds it empty.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The calls run one after another with no error handling. If any Clear throws, the lists
        ' before it stay cleared, every list after it keeps its old rows, and the exception
        ' reaches the caller.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Set straight after ContactLog_ActionCount is emptied, so by the time the flag reads True
        ' that list no longer holds counts cached before the change. This file only ever sets it
        ' to True and never resets it.
        RENNONOR.IsRefreshMenuCount = True
        ' The remaining 67 lists follow with nothing between them. A failure anywhere below leaves
        ' the flag already True while some lists still hold old rows.
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
        RENNONOR.DataLayer.Location.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_ByBondedPickListType.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_ByStockType.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_CompositeList.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        RENNONOR.DataLayer.StockLocation.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        ' A second alphabetical run starts here, holding the remaining DBUser lists, Permissions,
        ' the SQLUser lists and UnauthorisedSession; DBUser_SimpleList sits in the first run
        ' instead. Within this sub the order matters only for which lists stay stale when a call
        ' throws.
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        ' This is the last list. Reaching the end without an exception means all 81 lists were
        ' cleared and the flag was set.
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Has the same body as ExpireSaveRelatedCache, line for line. A list added to or removed from
    ''' one sub has to be changed in the other too, or saves and deletes will leave different caches
    ''' holding old rows.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        ' As on the save path, a Clear that throws stops the sequence. Every later list, and the
        ' flag if the failure comes before it, is left untouched.
        RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
        RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
        RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' As in the save path, the flag is set only once the fourteen lists above have cleared
        ' without error. Until something reads RENNONOR.IsRefreshMenuCount, the counts stay as they
        ' were.
        RENNONOR.IsRefreshMenuCount = True
        ' The 67 lists after the flag clear in the same order as on the save path. An error here
        ' leaves the flag True while the lists that follow keep rows cached before the delete.
        RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
        RENNONOR.DataLayer.Location.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_ByBondedPickListType.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_ByStockType.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_CompositeList.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
        RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
        RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        RENNONOR.DataLayer.StockLocation.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        ' This is the final clear. When it returns, the delete path has emptied the same 81 lists
        ' as the save path and left IsRefreshMenuCount True.
        RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
    End Sub

End Class

End Namespace
