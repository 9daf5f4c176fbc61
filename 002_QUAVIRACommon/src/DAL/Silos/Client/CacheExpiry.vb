Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.Address
Imports QUAVIRA.Common.DAL.Silos.Address_List
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderDelivery
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderDeliveryList
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderInvoice
Imports QUAVIRA.Common.DAL.Silos.Address_SalesOrderInvoiceList
Imports QUAVIRA.Common.DAL.Silos.BondedPickList
Imports QUAVIRA.Common.DAL.Silos.BondedPickList_List
Imports QUAVIRA.Common.DAL.Silos.BondedPickListItem
Imports QUAVIRA.Common.DAL.Silos.BondedPickListItem_List
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseDutyDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary
Imports QUAVIRA.Common.DAL.Silos.BondedStockPurchaseSummary_Search
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleDutyDetails
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_List
Imports QUAVIRA.Common.DAL.Silos.BondedStockSaleSummary_Search
Imports QUAVIRA.Common.DAL.Silos.BondedStockSummary
Imports QUAVIRA.Common.DAL.Silos.BrokingBondedStock
Imports QUAVIRA.Common.DAL.Silos.BrokingClientPrice
Imports QUAVIRA.Common.DAL.Silos.BrokingStock_CombinedList
Imports QUAVIRA.Common.DAL.Silos.Client
Imports QUAVIRA.Common.DAL.Silos.Client_DirectDebitList
Imports QUAVIRA.Common.DAL.Silos.Client_List
Imports QUAVIRA.Common.DAL.Silos.Client_Search
Imports QUAVIRA.Common.DAL.Silos.Client_SimpleList
Imports QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary
Imports QUAVIRA.Common.DAL.Silos.ClientPrice
Imports QUAVIRA.Common.DAL.Silos.ClientPrice_List
Imports QUAVIRA.Common.DAL.Silos.ClientPriceGroup
Imports QUAVIRA.Common.DAL.Silos.ClientPriceGroupPrice
Imports QUAVIRA.Common.DAL.Silos.ClientReceipt
Imports QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance
Imports QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList
Imports QUAVIRA.Common.DAL.Silos.ClientReceiptReconciliation
Imports QUAVIRA.Common.DAL.Silos.ClientStatement
Imports QUAVIRA.Common.DAL.Silos.ClientStatement_EmailList
Imports QUAVIRA.Common.DAL.Silos.ClientStatement_List
Imports QUAVIRA.Common.DAL.Silos.ClientStatementReceipt
Imports QUAVIRA.Common.DAL.Silos.ClientStatementSalesOrder
Imports QUAVIRA.Common.DAL.Silos.CommType_ByClientInvoiceSummary
Imports QUAVIRA.Common.DAL.Silos.CommType_ByPurchaseOrder
Imports QUAVIRA.Common.DAL.Silos.Contact
Imports QUAVIRA.Common.DAL.Silos.Contact_ClientDefault
Imports QUAVIRA.Common.DAL.Silos.Contact_SimpleList
Imports QUAVIRA.Common.DAL.Silos.ContactLog
Imports QUAVIRA.Common.DAL.Silos.ContactLog_ActionCount
Imports QUAVIRA.Common.DAL.Silos.ContactLog_ActionList
Imports QUAVIRA.Common.DAL.Silos.ContactLog_List
Imports QUAVIRA.Common.DAL.Silos.DBUser
Imports QUAVIRA.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending
Imports QUAVIRA.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending
Imports QUAVIRA.Common.DAL.Silos.DBUser_IsVerifyEmailPending
Imports QUAVIRA.Common.DAL.Silos.DBUser_List
Imports QUAVIRA.Common.DAL.Silos.DBUser_SimpleList
Imports QUAVIRA.Common.DAL.Silos.DBUser_SQLServerList
Imports QUAVIRA.Common.DAL.Silos.EventLog_Sage
Imports QUAVIRA.Common.DAL.Silos.EventLog_WooCommerce
Imports QUAVIRA.Common.DAL.Silos.EventLog_WooCommerceFullSync
Imports QUAVIRA.Common.DAL.Silos.Location
Imports QUAVIRA.Common.DAL.Silos.Location_ByBondedPickListType
Imports QUAVIRA.Common.DAL.Silos.Location_ByStockType
Imports QUAVIRA.Common.DAL.Silos.Location_CompositeList
Imports QUAVIRA.Common.DAL.Silos.Location_List
Imports QUAVIRA.Common.DAL.Silos.Location_SimpleList
Imports QUAVIRA.Common.DAL.Silos.Movement
Imports QUAVIRA.Common.DAL.Silos.Movement_BrokingStock
Imports QUAVIRA.Common.DAL.Silos.Movement_CurrentStock
Imports QUAVIRA.Common.DAL.Silos.Movement_CurrentStock_Editor
Imports QUAVIRA.Common.DAL.Silos.Movement_DiscontinuationStock
Imports QUAVIRA.Common.DAL.Silos.Movement_LocationStock_DutyPaidList
Imports QUAVIRA.Common.DAL.Silos.Movement_LocationStockList
Imports QUAVIRA.Common.DAL.Silos.Movement_RetailStock
Imports QUAVIRA.Common.DAL.Silos.Movement_TotalStockList
Imports QUAVIRA.Common.DAL.Silos.Movement_WineSearcherReport
Imports QUAVIRA.Common.DAL.Silos.PickList
Imports QUAVIRA.Common.DAL.Silos.PickList_List
Imports QUAVIRA.Common.DAL.Silos.PickListItem
Imports QUAVIRA.Common.DAL.Silos.Permissions
Imports QUAVIRA.Common.DAL.Silos.Product
Imports QUAVIRA.Common.DAL.Silos.Product_AgedStockReport
Imports QUAVIRA.Common.DAL.Silos.Product_ByClientID
Imports QUAVIRA.Common.DAL.Silos.Product_BySalesOrder
Imports QUAVIRA.Common.DAL.Silos.Product_FlagList
Imports QUAVIRA.Common.DAL.Silos.Product_LabelList
Imports QUAVIRA.Common.DAL.Silos.Product_List
Imports QUAVIRA.Common.DAL.Silos.Product_Search
Imports QUAVIRA.Common.DAL.Silos.Product_SimpleList
Imports QUAVIRA.Common.DAL.Silos.ProductItemCost_List
Imports QUAVIRA.Common.DAL.Silos.ProductPrice
Imports QUAVIRA.Common.DAL.Silos.ProductPrice_InvalidImport
Imports QUAVIRA.Common.DAL.Silos.ProductPrice_List
Imports QUAVIRA.Common.DAL.Silos.ProductPrice_validImport
Imports QUAVIRA.Common.DAL.Silos.ProductSelection
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_DeliveryCheckInList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_GRNIAnalysisList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_List
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_RecipientList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_Search
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_StockReturnList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrder_Unallocated
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderCreditLine
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_AnalysisList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryCheckInList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_DeliveryList
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_List
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_Search
Imports QUAVIRA.Common.DAL.Silos.PurchaseOrderLine_StockReturnList
Imports QUAVIRA.Common.DAL.Silos.Sage_ExportCustomer
Imports QUAVIRA.Common.DAL.Silos.Sage_RecordCount
Imports QUAVIRA.Common.DAL.Silos.SalesOrder
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryReport
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_DispatchList
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_Editor
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_InvoiceReport
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_List
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_Report
Imports QUAVIRA.Common.DAL.Silos.SalesOrder_TastingNotes
Imports QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine
Imports QUAVIRA.Common.DAL.Silos.SalesOrderCreditLine_GridLIst
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_DispatchList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_GridList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_List
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_LookUpInfo
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_PickList
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_SalesAnalysis
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_SalesAnalysis_EMailAddress
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_Search
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_ShortQty
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_TradingComparison
Imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_VCISList
Imports QUAVIRA.Common.DAL.Silos.SQLUser_Invalid
Imports QUAVIRA.Common.DAL.Silos.SQLUser_Missing
Imports QUAVIRA.Common.DAL.Silos.Stock
Imports QUAVIRA.Common.DAL.Silos.StockLocation
Imports QUAVIRA.Common.DAL.Silos.StockTake
Imports QUAVIRA.Common.DAL.Silos.StockTake_List
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_InvalidCorrectionList
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_List
Imports QUAVIRA.Common.DAL.Silos.StocktakeItem_Totals
Imports QUAVIRA.Common.DAL.Silos.StockTarget
Imports QUAVIRA.Common.DAL.Silos.StockTarget_List
Imports QUAVIRA.Common.DAL.Silos.Supplier
Imports QUAVIRA.Common.DAL.Silos.Supplier_List
Imports QUAVIRA.Common.DAL.Silos.Supplier_Search
Imports QUAVIRA.Common.DAL.Silos.Supplier_SimpleList
Imports QUAVIRA.Common.DAL.Silos.SupplierInvoice_Balance
Imports QUAVIRA.Common.DAL.Silos.SupplierPrice
Imports QUAVIRA.Common.DAL.Silos.SupplierPrice_InvalidImport
Imports QUAVIRA.Common.DAL.Silos.SupplierPrice_List
Imports QUAVIRA.Common.DAL.Silos.SupplierPrice_SimpleList
Imports QUAVIRA.Common.DAL.Silos.SupplierPrice_ValidImport
Imports QUAVIRA.Common.DAL.Silos.TillReconciliation
Imports QUAVIRA.Common.DAL.Silos.TillReconciliation_List
Imports QUAVIRA.Common.DAL.Silos.UnauthorisedSession
Imports QUAVIRA.Common.DAL.Silos.VoucherNo
Imports QUAVIRA.Common.DAL.Silos.VoucherNo_List
Imports QUAVIRA.Common.DAL.Silos.VoucherNo_Search
Imports QUAVIRA.Common.DAL.Silos.WooCommerceExport_ProductBySKU
Imports QUAVIRA.Common.DAL.Silos.WooCommerceImport_Log
Imports QUAVIRA.Common.DAL.Silos.WooCommerceImport_LogRetryList
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR


Namespace DAL.Silos.Client
    ''' <summary>
    ''' CacheExpiry holds two fixed lists of caches to empty after a write. ExpireDeleteRelatedCache
    ''' clears everything ExpireSaveRelatedCache clears plus 41 more: 127 caches on save against 168
    ''' on delete. A cache added to the save list also needs adding to the delete list. Otherwise a
    ''' delete would leave it holding old entries while a save clears it.
    ''' </summary>
    Public Class CacheExpiry


        ''' <summary>
        ''' Call after a record is saved. No record key is passed, so each list is emptied whole,
        ''' not just the entries the save touched. This path leaves several caches as they are:
        ''' address, location, supplier, stock location, pick list, bonded purchase summary, action
        ''' count, event log, Sage, till reconciliation, import retry, user and permission. A save
        ''' that changes data held in any of those gets no refresh from here.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' The calls run one after another with no handler. An exception from any Clear stops
            ' the sub, and every cache listed after it keeps its old entries.
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            ' Entries here run in alphabetical order of type name, and the main block of
            ' ExpireDeleteRelatedCache keeps the same order, with its delete-only entries slotted
            ' in by name. To add a cache, put it at its alphabetical place in both subs. The two
            ' lists can then still be compared side by side, which is the quickest way to see that
            ' every save entry also appears under delete.
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            ' The save path clears the bonded purchase details and duty details but not
            ' BondedStockPurchaseSummary or its search cache. After a save, a purchase summary
            ' served from cache may therefore still hold entries loaded before the save, while the
            ' details beside it are read afresh.
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            ' The sale side differs from the purchase side: the sale summary, its list and its
            ' search are cleared here as well as on delete. Bonded sale views and sale details are
            ' emptied together after a save.
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            ' The three broking caches sit between the bonded stock caches and the client caches
            ' only because of name order. Nothing in this sub reads a cache between two clears.
            ' The relative order of calls decides only which caches are skipped when an earlier
            ' call throws.
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Client is the 16th clear in this list. If it throws, the 15 caches above are already
            ' empty. The 111 below keep whatever they held, because nothing in this sub catches,
            ' logs or retries the failure.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
            ' ClientPrice, ClientPrice_List, ClientPriceGroup and ClientPriceGroupPrice are
            ' cleared one after another. A group cache and a group price cache are therefore
            ' emptied in the same run, unless a throw falls between them.
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            ' All four receipt caches are emptied on save: the receipt, its balance, the balance
            ' list and the reconciliation. None of them waits for the delete path.
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
            ' The statement caches, including the statement email list and the links from
            ' statements to receipts and sales orders, are cleared on both paths in the same
            ' order.
            RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
            ' Contact and its two list caches are emptied on save. Every Address cache is left for
            ' the delete path, so cached address lists are not refreshed by this sub.
            RENNONOR.DataLayer.Contact.CacheItemList.Clear()
            RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
            RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            ' ContactLog_ActionList and ContactLog_List are cleared on save, but
            ' ContactLog_ActionCount is not, and this sub never sets IsRefreshMenuCount. A cached
            ' action count can therefore stay as it was after a save while the action list beside
            ' it is reloaded.
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            ' All ten Movement caches, from Movement to Movement_WineSearcherReport, are cleared
            ' on both paths in the same order. A change that adds a Movement cache to one sub but
            ' not the other breaks the rule stated for the class.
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
            ' Only PickListItem is cleared on save; PickList and PickList_List are cleared on
            ' delete only.
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            ' The Product caches, ProductItemCost_List, the four ProductPrice caches and
            ' ProductSelection make up fifteen consecutive calls. The same fifteen appear
            ' unchanged in ExpireDeleteRelatedCache.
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
            ' The lower-case v in ProductPrice_validImport is kept as the type is written. Visual
            ' Basic matches names without regard to case, so a different casing here would still
            ' bind to the same member.
            RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
            ' Eight PurchaseOrder caches, PurchaseOrderCreditLine and seven PurchaseOrderLine
            ' caches follow: sixteen calls in total, repeated in this order under delete.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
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
            ' SalesOrder, its eight variants, the two credit line caches and the fourteen
            ' SalesOrderLine caches take 24 calls here. This sub takes no lock around the
            ' sequence. A reader running at the same time may find SalesOrder already empty while
            ' a SalesOrderLine cache further down still holds its entries, until the sub reaches
            ' it.
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
            ' SalesOrderCreditLine_GridLIst is written with a capital I, as the type is named.
            ' Because name matching is case-insensitive, this call and SalesOrderLine_GridList
            ' below still refer to two different types only because their names differ in more
            ' than case.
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
            ' The stock take, stock take item and stock target caches are eight calls, cleared on
            ' both paths in the same order. StockTake and StocktakeItem are separate types, and
            ' each has its own list cleared here.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            ' SupplierInvoice_Balance and the SupplierPrice caches are cleared on save, but
            ' Supplier and its lists are not. The cached Supplier lists keep their entries until
            ' the delete path runs.
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            ' The valid and invalid supplier price import caches are emptied together with
            ' SupplierPrice and its two lists. Entries cached from an earlier import do not
            ' survive a save that runs this sub to the end.
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' VoucherNo, its list and its search are cleared on both paths.
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            ' These two are the last of the 127 save clears. The sub sets no flag, so a caller
            ' that needs IsRefreshMenuCount raised after a write has to go through
            ' ExpireDeleteRelatedCache.
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Call after a record is deleted. It clears the full save set, then the address, location,
        ''' supplier, user, permission, session and log caches. It also sets the menu count flag.
        ''' Within this sub, only the flag's position next to the ContactLog_ActionCount clear
        ''' carries an ordering rule.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            'Related to Address
            RENNONOR.DataLayer.Address.CacheItemList.Clear()
            ' Address caches are cleared only on this path, so cached address lists survive any
            ' number of saves.
            RENNONOR.DataLayer.Address_List.CacheItemList.Clear()
            ' The delivery and invoice address caches, each with its list, are emptied with
            ' Address and Address_List: six Address calls, all ahead of the first entry shared
            ' with the save list.
            RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheItemList.Clear()
            RENNONOR.DataLayer.Address_SalesOrderDeliveryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheItemList.Clear()
            RENNONOR.DataLayer.Address_SalesOrderInvoiceList.CacheItemList.Clear()

            ' From here on, every save entry appears again in the same order. Delete-only entries
            ' are inserted by name, the first being BondedStockPurchaseSummary two calls below.
            RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear()
            ' BondedStockPurchaseSummary and its search are cleared only here, though the purchase
            ' details and duty details are cleared on save as well.
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
            ' Client is the 24th clear in this sub, against 16th in the save list. The six Address
            ' calls and the two purchase summary calls come ahead of it.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_DirectDebitList.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroup.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientReceipt_BalanceList.CacheItemList.Clear()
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
            RENNONOR.DataLayer.ContactLog.CacheItemList.Clear()
            ' ContactLog_ActionCount is the 49th clear. The menu count flag below is set only if
            ' all 49 calls up to and including this one return normally. If any of them throws,
            ' the flag keeps its previous value and none of the later clears run.
            RENNONOR.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()

            ' This is the only place in the class that sets IsRefreshMenuCount, so a save never
            ' marks menu counts for refresh. It sits after ContactLog_ActionCount is cleared, so
            ' that cache is already empty when the flag becomes true. Moving it above that clear
            ' would raise the flag while the old action count is still cached.
            RENNONOR.IsRefreshMenuCount = True

            ' 119 clears follow the flag. If one of them throws, IsRefreshMenuCount is already
            ' true even though every cache listed after the failure still holds its entries.
            RENNONOR.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            RENNONOR.DataLayer.ContactLog_List.CacheItemList.Clear()
            ' DBUser_SimpleList is cleared in this main block rather than with the other DBUser
            ' caches below. Either way it is cleared only on delete.
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            ' The Sage and WooCommerce event log caches are cleared only on delete.
            RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
            ' ExpireSaveRelatedCache leaves all six Location caches untouched; they are emptied
            ' only here.
            RENNONOR.DataLayer.Location.CacheItemList.Clear()
            ' The Location caches filtered by bonded pick list type and by stock type are emptied
            ' in the same run as the general Location lists. All six precede the Movement caches
            ' only by name order.
            RENNONOR.DataLayer.Location_ByBondedPickListType.CacheItemList.Clear()
            RENNONOR.DataLayer.Location_ByStockType.CacheItemList.Clear()
            RENNONOR.DataLayer.Location_CompositeList.CacheItemList.Clear()
            RENNONOR.DataLayer.Location_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Location_SimpleList.CacheItemList.Clear()
            ' From Movement down to PurchaseOrderLine_StockReturnList, the calls match the save
            ' list one for one, except for the two PickList entries inserted by name.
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
            ' PickList and PickList_List appear only in this list, while PickListItem is in both.
            RENNONOR.DataLayer.PickList.CacheItemList.Clear()
            RENNONOR.DataLayer.PickList_List.CacheItemList.Clear()
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
            ' This is the same fifteen-call Product, cost, price and selection run as in the save
            ' list, unchanged in order.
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
            ' The sixteen PurchaseOrder, credit line and PurchaseOrderLine calls here mirror the
            ' save list exactly.
            RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
            RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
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
            ' Sage_ExportCustomer and Sage_RecordCount are cleared only on delete.
            RENNONOR.DataLayer.Sage_ExportCustomer.CacheItemList.Clear()
            RENNONOR.DataLayer.Sage_RecordCount.CacheItemList.Clear()
            ' SalesOrder begins the same 24-call sales order, credit line and sales order line run
            ' as in the save list. The two Sage caches just above are placed ahead of it only by
            ' name.
            RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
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
            ' StockLocation is cleared here only; the save list has no StockLocation entry.
            RENNONOR.DataLayer.StockLocation.CacheItemList.Clear()
            ' StockTake through StockTarget_List are eight calls shared with the save list, all
            ' after the delete-only StockLocation clear.
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
            RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
            RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
            ' The four Supplier caches are cleared only on delete, while SupplierPrice and
            ' SupplierInvoice_Balance are cleared on both paths.
            RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
            ' Supplier_List, Supplier_Search and Supplier_SimpleList are emptied here alongside
            ' Supplier. A supplier list served from cache after a save keeps its entries until
            ' this sub reaches these calls.
            RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
            ' SupplierInvoice_Balance and the five SupplierPrice caches match the save list in
            ' order. They are cleared on both paths.
            RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
            ' Both TillReconciliation caches are cleared only on delete.
            RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
            ' VoucherNo through WooCommerceImport_Log are five calls that match the end of the
            ' save list. By the time WooCommerceImport_Log returns, all 127 save entries have been
            ' cleared in this run.
            RENNONOR.DataLayer.VoucherNo.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_List.CacheItemList.Clear()
            RENNONOR.DataLayer.VoucherNo_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()
            RENNONOR.DataLayer.WooCommerceImport_Log.CacheItemList.Clear()
            ' WooCommerceImport_LogRetryList is cleared only on delete, while
            ' WooCommerceImport_Log above is cleared on both paths.
            RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()

            'Relation with Permissions 
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            ' The nine user and permission caches, from DBUser to SQLUser_Missing, are emptied
            ' only after a delete; a save never touches them.
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            ' The pending-email caches for password reset, two-factor authenticator and email
            ' verification are cleared in the same run as DBUser, three calls after it.
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' Permissions is cleared after the six DBUser caches in this group and before the two
            ' SQLUser caches. DBUser_SimpleList was emptied much earlier, as the 52nd clear, while
            ' DBUser here is the 159th.
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            ' SQLUser_Invalid and SQLUser_Missing end the permission group. With
            ' UnauthorisedSession after them, they are the last three of the 168 clears.
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()

            ' UnauthorisedSession is the last clear, after the user and permission caches, and no
            ' save clears it.
            RENNONOR.DataLayer.UnauthorisedSession.CacheItemList.Clear()

        End Sub


    End Class
End Namespace
