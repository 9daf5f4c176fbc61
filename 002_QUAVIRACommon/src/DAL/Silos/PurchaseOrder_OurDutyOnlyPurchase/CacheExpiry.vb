Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.PurchaseOrder_OurDutyOnlyPurchase
    ''' <summary>
    ''' Lives in a different silo namespace from the caches it clears, and reaches them all through
    ''' RENNONOR.DataLayer.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties every listed silo cache at once, unexpired items included, so the next Get on
        ''' each one queries the database again. Silos left off this list keep serving their cached
        ''' rows until they expire, so a new silo tied to purchase, sales, stock or invoice data
        ''' needs a line here. The caches are cleared one after another with no lock, so a Get
        ''' running in the meantime can refill a cache that was already cleared.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Clears the row caches of a fixed set of RENNONOR.DataLayer silos covering pick
            ' lists, bonded and broking stock, client receipts and statements, delivery order
            ' lines, movements, products, purchase orders, sales orders, supplier invoices and one
            ' export lookup. It is a single shared method with no state of its own and needs no
            ' setup call first. Each line touches one silo's CacheItemList, and the lines are
            ' grouped by silo name so a new silo has an obvious place.
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            ' Nothing here catches an exception, so if any Clear throws, every silo listed after
            ' it keeps its cached rows while the ones above are already empty.
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            ' The base silo and its variants, such as the detail, duty, summary and _Search silos,
            ' each have their own CacheItemList, so each one needs its own line; clearing only the
            ' base leaves the variants serving old rows.
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' The broking stock silos are cleared together with the bonded ones, so both stock
            ' views are reloaded in the same pass.
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Client receipt, reconciliation and statement silos are included as well, so
            ' client-facing balances are read again after the order caches are gone.
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            ' This and the delivery order line silos below are the only per-purchase-order lookups
            ' outside the main PurchaseOrder block.
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryOrderLine_List.CacheItemList.Clear()
            ' Movement silos, including the report-shaped ones, are cleared here, so stock
            ' movement reports rebuild from the database on their next Get.
            RENNONOR.DataLayer.Movement.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear()
            ' This starts the PurchaseOrder and PurchaseOrderLine block, which runs to the last
            ' PurchaseOrderLine line and clears the header, list, search, analysis, delivery and
            ' stock-return variants of each.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
            ' Clears the recipient lists loaded by PurchaseOrder_RecipientList.API.Get.
            RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()
            ' This starts the SalesOrder and SalesOrderLine block, which runs to
            ' SalesOrderLine_VCISList and covers the editor, list, dispatch, report, credit line
            ' and analysis variants.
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
            ' This silo has its own cache apart from SalesOrderLine_SalesAnalysis, so clearing
            ' that one does not clear this one.
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
            ' The supplier invoice balance and reconciliation silos close the accounting-related
            ' caches.
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()
            ' This is the last line and the only export silo in the list, so after any failure
            ' above, its cache is the one most likely to be left uncleared.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
