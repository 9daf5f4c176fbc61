Option Explicit On

Imports [QUAVIRA].[Common].[DAL].[Helpers]

Namespace DAL.Silos.Title
''' <summary>
''' Clears cached order, client, stock, invoice and title results after a title changes, so screens
''' rebuild from fresh data.
''' </summary>
Public Class CacheExpiry

	''' <summary>
	''' Call after a title is saved. Every entry in each list is cleared, not only entries for the
	''' changed title, because no title key is passed in. A cache left off this list can go on
	''' serving the old title data.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' Bonded and broking stock views.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedPickList.CacheItemList.Clear()
		' Each name refers to a separate type with its own CacheItemList, so clearing
		' BondedPickList leaves BondedPickList_List untouched. Any view that may carry title data
		' needs its own line here.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedPickList_List.CacheItemList.Clear()
		' Each list is reached through its type name, so it is type-level state shared by every
		' caller in the process. One Clear here empties it for all screens at once, not only for
		' the caller's own screen.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedStockPurchaseDetails.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedStockSaleDetails.CacheItemList.Clear()
		' Nothing is read back from Clear and the method returns no result, so a caller cannot
		' tell which lists held entries. The effect shows only when a screen next asks for data.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedStockSaleDutyDetails.CacheItemList.Clear()
		' No Try block surrounds these calls. If any Clear throws, the exception leaves the method
		' at that point, and every list on later lines keeps its old entries, the title cache at
		' the end included.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BrokingBondedStock.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BrokingStock_CombinedList.CacheItemList.Clear()
		' Client, contact and commission type views.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client.CacheItemList.Clear()
		' The search and simple-list forms of the client views are separate caches from Client
		' itself. They are cleared together so no variant keeps data that the others have dropped.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client_Search.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client_SimpleList.CacheItemList.Clear()
		' A worked example of the scope: if ClientInvoiceSummary holds summaries for 30 clients
		' and only 2 involve the changed title, all 30 are dropped, and each is rebuilt on its
		' next request.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientInvoiceSummary.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientReceipt.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientReceiptReconciliation.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientStatement_EmailList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientStatementReceipt.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientStatementSalesOrder.CacheItemList.Clear()
		' No call here depends on an earlier one, since none of them reads a list. Moving a line
		' within the method changes only which lists survive if a Clear throws partway.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].CommType_ByClientInvoiceSummary.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].CommType_ByPurchaseOrder.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Contact.CacheItemList.Clear()
		' Contact_ClientDefault and Contact_SimpleList are cleared in the same pass as Contact, so
		' the detail and list forms of contacts stay in step after a save.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Contact_ClientDefault.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Contact_SimpleList.CacheItemList.Clear()
		' Stock movement and per-order product views.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Movement.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Movement_WineSearcherReport.CacheItemList.Clear()
		' Product_BySalesOrder sits with the movement group, but it is one more independent list.
		' Its position matters only under the exception rule above.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Product_BySalesOrder.CacheItemList.Clear()
		' Purchase order views.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder.CacheItemList.Clear()
		' The purchase order block has eight lists: the record itself, its List and Search forms,
		' and the DeliveryCheckInList, GRNIAnalysisList, RecipientList, StockReturnList and
		' Unallocated views.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_RecipientList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_Search.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_StockReturnList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_Unallocated.CacheItemList.Clear()
		' Sales order headers, then credit lines and order lines.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder.CacheItemList.Clear()
		' Of the 57 Clear calls in this method, 22 fall in this sales order block, the largest.
		' The order lines alone account for twelve of them.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_DispatchList.CacheItemList.Clear()
		' SalesOrder_Editor is cleared as well. An editor opened after the save therefore loads
		' its data afresh rather than from an entry cached before the title changed.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_Editor.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_InvoiceReport.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_Report.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderCreditLine.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		' This call starts the order line block: SalesOrderLine and its eleven named variants,
		' each with its own list, run down to SalesOrderLine_VCISList.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_DispatchList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_GridList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_LookUpInfo.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_PendingList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_PickList.CacheItemList.Clear()
		' Both SalesAnalysis lists are cleared. The EMailAddress variant is its own type, and
		' clearing only one would let the two disagree about the title.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_Search.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_ShortQty.CacheItemList.Clear()
		' This is the last order line view cleared. After it, the only lists still to empty in
		' this method are SupplierInvoice_Balance and Title.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_VCISList.CacheItemList.Clear()
		' Supplier invoice balances.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SupplierInvoice_Balance.CacheItemList.Clear()
		' The title cache itself is cleared as well, since the saved record changed.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Title.CacheItemList.Clear()
	End Sub
	
	''' <summary>
	''' Call after a title is deleted. This list matches the save list entry for entry. When adding
	''' a cache, add it to both lists unless a delete needs a different set.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		' The calls follow the same order as ExpireSaveRelatedCache, with 57 in each method and
		' Title last in both. A side-by-side comparison therefore shows at once if the two lists
		' drift apart.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedPickList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedPickList_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedStockPurchaseDetails.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedStockSaleDetails.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BondedStockSaleDutyDetails.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BrokingBondedStock.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].BrokingStock_CombinedList.CacheItemList.Clear()
		' Group headings are left off here, but the blocks run in the same sequence as the save
		' method: bonded and broking stock, clients and contacts, movements, purchase orders,
		' sales orders, then supplier invoices.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client_Search.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Client_SimpleList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientInvoiceSummary.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientReceipt.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientReceiptReconciliation.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientStatement_EmailList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientStatementReceipt.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].ClientStatementSalesOrder.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].CommType_ByClientInvoiceSummary.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].CommType_ByPurchaseOrder.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Contact.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Contact_ClientDefault.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Contact_SimpleList.CacheItemList.Clear()
		' The same exception rule applies here. If a Clear throws partway, the lists after it,
		' Title included, still hold entries that may refer to the deleted title.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Movement.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Movement_WineSearcherReport.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Product_BySalesOrder.CacheItemList.Clear()
		' The purchase order views are emptied as the same block of eight as in the save method,
		' in the same order.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_RecipientList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_Search.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_StockReturnList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].PurchaseOrder_Unallocated.CacheItemList.Clear()
		' Because each whole list is cleared, no key of the deleted title is needed. Its entries
		' cannot survive in any of these caches once the calls have run.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_DispatchList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_Editor.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_InvoiceReport.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrder_Report.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderCreditLine.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
		' A worked example: deleting a title used on 5 of 200 cached order lines still empties all
		' 200 entries in SalesOrderLine, and the next load rebuilds all of them.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_DispatchList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_GridList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_List.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_LookUpInfo.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_PendingList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_PickList.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_Search.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_ShortQty.CacheItemList.Clear()
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SalesOrderLine_VCISList.CacheItemList.Clear()
		' Calling this method twice in a row repeats the same 57 clears and returns no result
		' either time. Callers can expire after a delete without tracking whether a save already
		' did.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].SupplierInvoice_Balance.CacheItemList.Clear()
		' Drops the deleted title's cached entries along with every other title entry.
		[QUAVIRA].[Common].[Helpers].[RENNONOR].[DataLayer].Title.CacheItemList.Clear()
	End Sub

End Class
End Namespace
