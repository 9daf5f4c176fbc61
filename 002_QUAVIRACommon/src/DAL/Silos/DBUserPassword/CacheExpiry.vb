' Empties the cached item lists held as shared state by a long run of RENNONOR.DataLayer types,
' and raises the RENNONOR.IsRefreshMenuCount flag along the way. All the work sits in one shared
' routine. It walks the types in a fixed sequence and calls Clear on each type's shared
' CacheItemList. The sequence has two blocks: first the trading, stock, order, pricing, client and
' event log caches, then a block of user, permission, SQL user, session, scheduled job and website
' action caches. The class keeps no state of its own. Everything it changes belongs to other
' types.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBUserPassword
''' <summary>
''' Declares no properties, constructors or instance members, so callers reach it only through its
''' shared routine and never need an object. Every effect lands on shared members of other types.
''' Those members are process-wide by the language's rules, so one call changes what every caller in
''' the process sees in those caches, not just the caller's own view.
''' </summary>
Public Class CacheExpiry


#Region "Properties"
#End Region

#Region "Constructors"
#End Region

#Region "Methods"
#Region "Save related"
	''' <summary>
	''' Takes no arguments and returns nothing. It runs straight through with no branching, so every
	''' listed cache is cleared on every call, whether or not it held anything. There is no Try
	''' block, so if any Clear call throws, the exception leaves the routine at once and every cache
	''' later in the sequence keeps whatever it held. If the failure comes before the
	''' ContactLog_ActionCount step, the menu flag is also left as it was. No lock is taken, so
	''' concurrent calls are not coordinated here. User and security caches are grouped after the
	''' blank line, so a new cache belongs in whichever block matches its kind.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()

		'BondedPickList
		RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
		'BondedPickList_List
		RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
		'BondedPickListItem
		RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
		'BondedPickListItem_List
		RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
		'BondedStockPurchaseDetails
		RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
		'BondedStockPurchaseDutyDetails
		RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
		'BondedStockSaleDetails
		RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
		'BondedStockSaleDutyDetails
		RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
		'BondedStockSaleSummary
		RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
		'BondedStockSaleSummary_Search
		RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
		'BondedStockSummary
		RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
		'BrokingBondedStock
		RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
		'BrokingClientPrice
		RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
		'BrokingStock_CombinedList
		RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
		'Client
		RENNONOR.DataLayer.Client.CacheItemList.Clear()
		'Client_List
		RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
		'Client_Search
		RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
		'Client_SimpleList
		RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
		'ClientInvoiceSummary
		RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
		'ClientPrice
		RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
		'ClientPrice_List
		RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
		'ClientPriceGroupPrice
		RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
		'ClientReceipt
		RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
		'ClientReceipt_Balance
		RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
		'ClientReceipt_BalanceList
		RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
		'ClientReceiptReconciliation
		RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
		'ClientStatement
		RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
		'ClientStatement_EmailList
		RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
		'ClientStatement_List
		RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
		'ClientStatementReceipt
		RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
		'ClientStatementSalesOrder
		RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
		'CommType_ByClientInvoiceSummary
		RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
		'CommType_ByPurchaseOrder
		RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
		'ContactLog
		RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
		'ContactLog_ActionCount
		RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
		' The flag is raised directly after the ContactLog_ActionCount cache is emptied, which
		' pairs it with that cache in the sequence rather than with the end of the routine. This
		' routine only ever sets it to True and never sets it back to False, so any reset must
		' happen in code that reads it. Because the assignment sits mid-sequence, an exception
		' from an earlier Clear call leaves the flag unchanged, while one from a later call leaves
		' it set even though later caches were not cleared.
		RENNONOR.IsRefreshMenuCount = True
		'ContactLog_ActionList
		RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
		'ContactLog_List
		RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
		'DBUser_SimpleList
		RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
		'EventLog_Sage
		RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
		'EventLog_WooCommerce
		RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
		'EventLog_WooCommerceFullSync
		RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
		'Movement
		RENNONOR.DataLayer.Movement.CacheItemList.Clear()
		'Movement_BrokingStock
		RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
		'Movement_CurrentStock
		RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
		'Movement_CurrentStock_Editor
		RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
		'Movement_DiscontinuationStock
		RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
		'Movement_LocationStock_DutyPaidList
		RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
		'Movement_LocationStockList
		RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear()
		'Movement_RetailStock
		RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
		'Movement_TotalStockList
		RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
		'Movement_WineSearcherReport
		RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
		'PickList
		RENNONOR.DataLayer.PickList.CacheItemList.Clear()
		'PickList_List
		RENNONOR.DataLayer.PickList_List.CacheItemList.Clear()
		'PickListItem
		RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
		'Product
		RENNONOR.DataLayer.Product.CacheItemList.Clear()
		'Product_AgedStockReport
		RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear()
		'Product_ByClientID
		RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
		'Product_BySalesOrder
		RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
		'Product_FlagList
		RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
		'Product_LabelList
		RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear()
		'Product_List
		RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
		'Product_Search
		RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
		'Product_SimpleList
		RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear()
		'ProductItemCost_List
		RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
		'ProductPrice
		RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear()
		'ProductPrice_InvalidImport
		RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
		'ProductPrice_List
		RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
		'ProductPrice_validImport
		RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
		'ProductSelection
		RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
		'PurchaseOrder
		RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
		'PurchaseOrder_DeliveryCheckInList
		RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		'PurchaseOrder_GRNIAnalysisList
		RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		'PurchaseOrder_List
		RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
		'PurchaseOrder_RecipientList
		RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
		'PurchaseOrder_Search
		RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
		'PurchaseOrder_StockReturnList
		RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
		'PurchaseOrder_Unallocated
		RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
		'PurchaseOrderCreditLine
		RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
		'PurchaseOrderLine
		RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
		'PurchaseOrderLine_AnalysisList
		RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
		'PurchaseOrderLine_DeliveryCheckInList
		RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
		'PurchaseOrderLine_DeliveryList
		RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
		'PurchaseOrderLine_List
		RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
		'PurchaseOrderLine_Search
		RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
		'PurchaseOrderLine_StockReturnList
		RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
		'SalesOrder
		RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
		'SalesOrder_ClientInvoiceSummaryList
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		'SalesOrder_ClientInvoiceSummaryReport
		RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		'SalesOrder_DispatchList
		RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
		'SalesOrder_Editor
		RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
		'SalesOrder_InvoiceReport
		RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
		'SalesOrder_List
		RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
		'SalesOrder_Report
		RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
		'SalesOrder_TastingNotes
		RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
		'SalesOrderCreditLine
		RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
		'SalesOrderCreditLine_GridLIst
		RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		'SalesOrderLine
		RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
		'SalesOrderLine_DispatchList
		RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
		'SalesOrderLine_GridList
		RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
		'SalesOrderLine_List
		RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		'SalesOrderLine_LookUpInfo
		RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
		'SalesOrderLine_PendingList
		RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
		'SalesOrderLine_PickList
		RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
		'SalesOrderLine_SalesAnalysis
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		'SalesOrderLine_SalesAnalysis_EMailAddress
		RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		'SalesOrderLine_Search
		RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
		'SalesOrderLine_ShortQty
		RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
		'SalesOrderLine_TradingComparison
		RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
		'SalesOrderLine_VCISList
		RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
		'StockTake
		RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
		'StockTake_List
		RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
		'StocktakeItem
		RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
		'StocktakeItem_InvalidCorrectionList
		RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
		'StocktakeItem_List
		RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
		'StocktakeItem_Totals
		RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
		'StockTarget
		RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
		'StockTarget_List
		RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
		'SupplierInvoice_Balance
		RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
		'SupplierPrice
		RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
		'SupplierPrice_InvalidImport
		RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
		'SupplierPrice_List
		RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
		'SupplierPrice_SimpleList
		RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
		'SupplierPrice_ValidImport
		RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
		'TillReconciliation
		RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
		'TillReconciliation_List
		RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
		'WooCommerceExport_ProductBySKU
		RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

		'DBUser
		RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
		'DBUser_IsAllPasswordResetEmailPending
		RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
		'DBUser_IsTwoFactorAuthenticatorEmailPending
		RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
		'DBUser_IsVerifyEmailPending
		RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
		'DBUser_List
		RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
		'DBUser_SQLServerList
		RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
		'DBUserPermission
		RENNONOR.DataLayer.DBUserPermission.CacheItemList.Clear()
		'DBUserRoleSecurity
		RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
		'DBUserRoleSecurity_List
		RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
		'Permissions
		RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
		'Permissions_Web
		RENNONOR.DataLayer.Permissions_Web.CacheItemList.Clear()
		'SQLUser_Invalid
		RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
		'SQLUser_Missing
		RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
		'UnauthorisedSession
		RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()
		'DBScheduleJob
		RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
		'WebsiteAction
		RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

	End Sub
#End Region

#End Region

End Class
End Namespace
