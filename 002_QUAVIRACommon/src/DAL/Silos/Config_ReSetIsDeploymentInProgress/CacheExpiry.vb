' Empties a fixed set of data-layer cache lists and raises the menu-count refresh flag after the
' deployment flag procedure has run. API.Execute calls ExpireProcessRelatedCache from its Finally
' block, so this happens after success and failure alike. The sub holds no state and takes no
' input: each call clears the same lists in the same order, and a second call only clears lists
' that are already empty. Only the lists named here are emptied, so a data-layer cache that is not
' listed keeps its items across the call.
Option Explicit On

Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Config_ReSetIsDeploymentInProgress
	Public Class CacheExpiry
		''' <summary>
		''' Each list is emptied in place through Clear, so code holding a reference to one of these
		''' lists sees it empty afterwards. The lists are cleared one after another, so another
		''' thread reading during the call can find some already empty while others still hold
		''' items.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' The first block, up to the blank line, is kept roughly in alphabetical order of
			' member name, which makes it easier to check whether a member is already listed.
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
			' Set on every call at this point, whether or not the ContactLog lists held anything.
			' It sits between two ContactLog clears, so a concurrent reader can see it True while
			' ContactLog_ActionList and the lists after it are not yet cleared.
			RENNONOR.IsRefreshMenuCount = True
			RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
			RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
			' DBUser_SimpleList is cleared in this alphabetical block while the other DBUser lists
			' are cleared in the group further down. Both blocks run on every call, so the split
			' does not change the end state.
			RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
			RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
			RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
			' None of these clears depends on another, so reordering lines changes only what a
			' concurrent reader might see mid-call, not the state after the sub returns.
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
			' Product, ProductItemCost and ProductPrice lists follow one another here, with the
			' import variants beside their parent list.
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
			' PurchaseOrder and SalesOrder lists each have several list, search and grid variants;
			' every variant is a separate cache and must be named on its own line to be emptied.
			RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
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
			' StockTake and StocktakeItem differ in letter case, and both spellings appear as
			' separate members.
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
			' This line and the WooCommerce lines after it end the alphabetical block.
			RENNONOR.DataLayer.VATRate.CacheItemList.Clear()
			RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
			RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
			RENNONOR.DataLayer.WooCommerceImport_LogList.CacheItemList.Clear()

			' From here the lists are grouped by blank lines instead of running alphabetically;
			' each group is still cleared on every call, exactly like the block above.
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

			' Config lists are cleared along with the rest.
			RENNONOR.DataLayer.Config.CacheItemList.Clear()
			RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()

			' Schedule and scheduler job lists form their own group.
			RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
			RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
			RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

			' Error log timeout lists are cleared as well.
			RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
			RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()

			' Last clear; after it returns, Execute's Finally goes on to close and dispose the
			' connection.
			RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
