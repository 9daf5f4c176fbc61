Option Explicit On
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Client_Add

	''' <summary>
	''' Cache-clearing routine used when a client is created.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Empties each silo's whole CacheItemList, not just entries for one client, so every call
		''' clears all of them whichever client was added. A silo not listed here keeps its cached
		''' entries after a client is created, so a new silo whose cached data can change when a
		''' client is added needs its own line here. The calls are independent; if one throws, the
		''' silos after it are left uncleared. This routine takes no parameters and reads no state,
		''' so calling it twice in a row leaves the same result as calling it once.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' Silos are listed in name order, which makes a missing or duplicated entry easier to
			' spot when adding one.
			RENNONOR.DataLayer.Address.CacheItemList.Clear()
			' The Address silo on the line before and each of these variants is cleared by its own
			' line. This routine does not rely on one call emptying another silo, so a new Address
			' variant needs its own entry in this group.
			RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
			RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
			RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
			RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()
			' The sort puts an underscore before letters, so BondedPickList_List comes ahead of
			' BondedPickListItem. A new silo named BondedPickList_Search would go between those
			' two, not after BondedPickListItem_List.
			RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
			' The bonded stock purchase, sale, duty and summary silos all have the same prefix, so
			' they stay together. The summary's underscore variants follow the bare
			' BondedStockSaleSummary entry.
			RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
			RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
			RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
			RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
			' Client and its underscore variants come before ClientInvoiceSummary under the same
			' underscore-first rule. If this call throws, every line from Client_DirectDebitList
			' to the end is skipped, and those silos keep their entries.
			RENNONOR.DataLayer.Client.CacheItemList.Clear()
			RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
			RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear()
			' The receipt and reconciliation silos have their own lines. Clearing the Client silos
			' above does not cover them here.
			RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
			' The statement silos that mention receipts and sales orders are cleared by name in
			' this group. The SalesOrder group further down clears its own silos separately.
			RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
			RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
			RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			' Contact sorts after the CommType entries and before Movement. Its underscore
			' variants precede ContactLog, which starts its own short run.
			RENNONOR.DataLayer.Contact.CacheItemList.Clear()
			RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
			RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
			RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
			RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
			' Each Movement underscore variant follows the bare Movement entry. The two Product
			' silos after this group sit between Movement and PurchaseOrder.
			RENNONOR.DataLayer.Movement.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear()
			RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
			RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear()
			RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
			' PurchaseOrder and its underscore variants are cleared together. A throw anywhere in
			' this run leaves every SalesOrder, Supplier and VoucherNo silo still filled.
			RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
			RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
			' SalesOrder is cleared first, then its underscore variants, then SalesOrderCreditLine
			' and SalesOrderLine. That order is why SalesOrder_Report comes before
			' SalesOrderCreditLine.
			RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
			' Visual Basic resolves names without regard to case, so the mixed casing in GridLIst
			' still binds to the declared member.
			RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
			' SalesOrderLine has the longest run of variants in this routine. Each variant's list
			' is emptied separately, so leaving one out keeps only that variant's entries.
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
			' The Supplier silos come after all the sales order lines in name order, followed by
			' the single SupplierInvoice_Balance entry.
			RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
			RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
			RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear()
			RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
			' VoucherNo and its list and search variants are cleared by their own lines, like the
			' other groups.
			RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
			RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
			RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
			' These last two lines run only when every earlier call has returned. A throw anywhere
			' above leaves both of these silos holding their entries.
			RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
			RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
		End Sub

	End Class
End Namespace
