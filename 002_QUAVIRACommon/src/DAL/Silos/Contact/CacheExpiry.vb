' Empties the in-memory cache lists held on a fixed set of data-layer types so that data touching
' contacts is read afresh after it changes. The class offers two shared entry points, one for the
' save path and one for the delete path. Each calls Clear on the CacheItemList of every listed
' type in turn. Both walk the same 64 types in the same alphabetical order. Neither takes
' arguments, returns a value or keeps state of its own; the only shared state is the per-type
' lists they clear.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Contact

  ''' <summary>
  ''' Holds only shared methods, so callers invoke them on the class name without creating an
  ''' instance. It sits in the contact namespace, but the lists it clears span clients, suppliers,
  ''' purchase and sales orders, stock, movements and statements.
  ''' </summary>
  Public Class CacheExpiry

#Region " ExpireSaveRelatedCache "

    ''' <summary>
    ''' Call after a contact-related record is saved. No step depends on another, so the order has
    ''' no meaning beyond matching the delete list. The Clear calls run one after another; if one
    ''' throws, the exception leaves the method and every list after it keeps its cached entries.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' Bonded stock and pick list caches come first. Every entry follows the same pattern: it
      ' reaches the type's CacheItemList through the full namespace and clears it, without
      ' checking whether the list holds anything.
      RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
      RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
      ' Each variant of a type, such as its list, search and simple list forms, is cleared through
      ' its own CacheItemList, so each needs its own call. Clearing Client alone would leave the
      ' Client_List, Client_Search and Client_SimpleList entries in place.
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      ' The Contact caches fall in the alphabetical run by type name rather than coming first.
      RENNONOR.DataLayer.Contact.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
      ' Purchase order caches cover the record itself and its delivery check-in, analysis,
      ' recipient, search, stock return and unallocated forms, each cleared in its own call.
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
      ' Sales order and sales order line caches make up the largest block, covering editor,
      ' report, dispatch, pick, analysis, search and short quantity forms.
      RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
      RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
      ' Supplier caches mirror the client block with record, list, search and simple list forms,
      ' followed by the supplier invoice balance.
      RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
      ' Last entry of the save list; the delete list below ends on the same type.
      RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

    End Sub

#End Region

#Region " ExpireDeleteRelatedCache "

    ''' <summary>
    ''' Call after a contact-related record is deleted. Its body matches ExpireSaveRelatedCache
    ''' entry for entry. A type added to or removed from one list therefore changes only that path
    ''' unless both lists are edited.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
      RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
      RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
      RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
      RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
      RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
      RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement.CacheItemList.Clear()
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
      RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
      RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
      RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
      RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
      ' As in the save path, reaching this line means every earlier Clear call returned without
      ' throwing.
      RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

    End Sub

#End Region

  End Class

End Namespace
