' Passes the CacheItemList of 80 classes under Common.Helpers.RENNONOR.DataLayer, one at a time,
' to Helpers.Extensions.Clear. It offers two parameterless Shared routines, one named for saves
' and one for deletes, and both pass the same lists in the same order. The class keeps no state of
' its own. The only state it touches is those lists, which are reached through their class names
' and so are shared by every caller. The calls run in sequence with no error handling, so an
' exception from any call ends that routine before the lists after it are reached.
Namespace DAL.Silos.SupplierPrice
''' <summary>
''' Holds only Shared members and no fields, so callers use the type name directly and never create
''' an instance. Nothing set up beforehand is read, so either routine can be called at any time and
''' any number of times.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Passes all 80 lists in turn to Helpers.Extensions.Clear and returns nothing. It takes no
    ''' arguments, so it cannot narrow the work to one record; every call covers the full set. The
    ''' set matches ExpireDeleteRelatedCache line for line, so a class added to or removed from one
    ''' routine must be changed in the other as well, or the two will drift apart.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Each line reads CacheItemList through the class name, so it is a shared member and the
        ' same object for every caller. No call uses a result from an earlier call, and the lines
        ' are grouped by name prefix, so no order between them is needed in this code.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList)
        ' The Broking entries include classes whose names also begin with Bonded and Stock. Each
        ' one has its own CacheItemList, so each needs its own line here.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList)
        ' ClientPrice, ClientPrice_List and ClientPriceGroupPrice are separate types, so passing
        ' one of their lists does not reach the other two.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList)
        ' The Movement class and each of its underscore-suffixed variants hold their own
        ' CacheItemList, so each name is passed on its own line, one after another.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList)
        ' PickListItem is separate from the BondedPickListItem lists passed at the top of the
        ' routine, so it needs a line of its own here.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList)
        ' The Product group runs from the base class through its list, search and report variants,
        ' one Clear call for each class.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList)
        ' ProductPrice_validImport is written with a lower-case v while the SupplierPrice import
        ' class further down uses an upper-case V. These are kept as the class names stand, so
        ' match their exact spelling when adding or searching.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList)
        ' The purchase order lines come next. The credit line class and the base line class are
        ' passed first, followed by six PurchaseOrderLine variants.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList)
        ' SalesOrder_TastingNotes sits apart from the SalesOrderLine group because of how its name
        ' sorts, not because of any dependency on it.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList)
        ' SalesOrderCreditLine_GridLIst keeps its mixed-case spelling from the class name it
        ' refers to.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList)
        ' The SalesOrderLine group is the largest block here: the base class plus thirteen
        ' variants, each passed separately.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList)
        ' StockTake, StocktakeItem and StockTarget are three distinct type names that differ in
        ' letter case. Each group passes its base class and its variants in turn.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList)
        ' The SupplierPrice group includes the class whose name matches this namespace, together
        ' with its list and import variants and SupplierQuote.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheItemList)
        ' This is the last call. When it returns, every one of the 80 lists has been handed to
        ' Clear once, unless an earlier call threw.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList)

    End Sub

    ''' <summary>
    ''' Passes the same 80 lists as ExpireSaveRelatedCache, in the same order, and likewise takes no
    ''' arguments and returns nothing. Because the two routines are identical, callers get the same
    ''' effect from either one. They stay separate entry points, so the save and delete cases could
    ''' be given different sets later without changing callers.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' As in the save routine, each CacheItemList is read through its class name, so clearing
        ' it here affects every user of that class, not just the record being deleted.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedPickListItem.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BondedStockSummary.CacheItemList)
        ' The Broking lines follow the same order as in the save routine. Keeping both routines in
        ' this order makes a line-by-line comparison simple.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BrokingClientPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList)
        ' These are the same ten Movement classes as in the save routine, each with its own list
        ' and its own call.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList)
        ' PickListItem and the Product group follow, matching the save routine's ordering exactly.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PickListItem.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_ByClientID.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_FlagList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_LabelList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductItemCost_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProductSelection.CacheItemList)
        ' The purchase order credit line and the purchase order line groups are passed here, the
        ' same as in the save path.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList)
        ' This is the SalesOrderLine block again: fourteen classes, each cleared through its own
        ' CacheItemList.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList)
        ' The stocktake and stock target groups repeat the save routine's entries, with the same
        ' mixed-case type names.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTake.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTake_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTarget.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.StockTarget_List.CacheItemList)
        ' The SupplierPrice lists and SupplierQuote are passed here in the same order as in the
        ' save routine.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList)
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.SupplierQuote.CacheItemList)
        ' This is the final call of the delete routine. An exception from any earlier line would
        ' skip this one and every line between the two.
        Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList)

    End Sub

End Class
End Namespace
