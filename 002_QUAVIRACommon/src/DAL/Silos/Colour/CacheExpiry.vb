' Clears the cached item lists held by a long, fixed set of data-layer types, so that their cached
' results are dropped after a save or a delete. The class keeps no state of its own. Each shared
' method takes no arguments, returns nothing, and calls Clear on the shared CacheItemList member
' of every listed type, one after another. The two methods clear the same 80 lists in the same
' order, so calling either one has the same effect, and calling both only repeats the same clears.
' Nothing catches exceptions, so if any Clear call throws, the lists after it stay as they were
' and the exception reaches the caller.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Colour
''' <summary>
''' Only shared methods are declared, so callers use the class name directly and no instance is
''' needed.
''' </summary>
Public Class CacheExpiry

#Region "Shared Methods"
    ''' <summary>
    ''' Named for use after a save. The lists it clears cover bonded stock, client prices,
    ''' movements, products, purchase and sales order lines, stocktakes, stock targets and supplier
    ''' prices, so it reaches well past the colour data that the namespace names.
    ''' </summary>
    Shared Sub ExpireSaveRelatedCache()

        ' First group, with 15 clears: bonded pick lists, bonded stock purchase, sale and summary
        ' data, broking data, and client prices. Each line clears a separate type's list. The
        ' order matters only for which lists are left untouched if a call throws partway through.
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

        ' The Colour list comes 16th, after the 15 above. Ten movement and stock-level views
        ' follow it, making 11 clears in this group.
        RENNONOR.DataLayer.Colour.CacheItemList.Clear()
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

        ' Product lists, including search, flag, label and simple lists, then product item costs
        ' and product prices. This group has 12 clears.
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

        ' Product price import lists (valid and invalid), product selection, purchase order credit
        ' lines and eight purchase order line views. This group has 12 clears.
        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()

        ' Three clears for sales order tasting notes and sales order credit lines, kept apart from
        ' the sales order line views that follow.
        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()

        ' Eleven sales order line views, including lists, search, analysis, pick, pending,
        ' dispatch and trading comparison. The base SalesOrderLine list is cleared last, 64th
        ' overall.
        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()

        ' Sales order line short-quantity lists, then stocktakes, stocktake items, stock targets
        ' and the base supplier price list. This group has 11 clears.
        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear()
        RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget.CacheItemList.Clear()
        RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear()

        ' The final five clears cover supplier price imports and lists and the export lookup by
        ' SKU. This brings the total to 80.
        RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()


    End Sub

    ''' <summary>
    ''' Clears exactly the same lists, line for line and in the same order, as
    ''' ExpireSaveRelatedCache. A type added to or removed from one method has to be changed in the
    ''' other as well, or saves and deletes will expire different sets of caches.
    ''' </summary>
    Shared Sub ExpireDeleteRelatedCache()

        ' Group sizes for checking this list against the save method: 15 here, then 11, 12, 12, 3,
        ' 11, 11 and 5, which gives 80 in all.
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

        ' Colour sits at the same position here as in the save method, 16th, so the two lists can
        ' be compared group by group.
        RENNONOR.DataLayer.Colour.CacheItemList.Clear()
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

        ' Product and product price lists. This group has 12 clears, as in the save method.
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

        ' Import, selection and purchase order line lists, with 12 clears. This ends at the 50th
        ' list.
        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear()

        ' Tasting notes and sales order credit lines, three clears, which are positions 51 to 53.
        RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()

        RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
        ' The base SalesOrderLine list comes 64th, after ten of its views. The clears do not
        ' depend on one another, so this order only matters if an earlier call throws.
        RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()

        RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
        RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
        ' Stocktake, stocktake item and stock target lists are cleared in the same sequence as in
        ' the save method.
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
        ' This is the 80th and last clear. If control returns normally from here, Clear has been
        ' called once on every listed cache during this call.
        RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear()

    End Sub

#End Region

End Class
End Namespace
