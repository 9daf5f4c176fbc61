Imports QUAVIRA.Common.DAL.Silos
Imports Helpers = QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.ProductPrice

  ''' <summary>
  ''' Each CacheItemList is reached through its type name rather than through an instance, so there
  ''' is one list per type, shared by everything in the process. Clearing it drops every cached
  ''' entry, not only those for the price that changed, because neither method takes a product or
  ''' price key.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Call this after a price has been saved. The lists are only emptied here, not refilled, so
    ''' whatever reads them next has to load them again. A list left out of this set keeps serving
    ''' entries that were read before the save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' If any Clear call throws, none of the calls after it run and those lists keep their old
      ' entries. A failure part way through therefore leaves some lists emptied and the rest
      ' stale. The calls run in name order, ignoring case, so this set can be compared line by
      ' line with the delete method.
      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
      ' The _List type has a CacheItemList of its own, reached through a different type name from
      ' BondedPickListItem above. Emptying one does not empty the other, so each name needs its
      ' own line, and dropping one of a pair leaves that list stale.
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
      ' No value passes from one Clear to the next. A call's position only decides which lists are
      ' already empty if a later call throws. For example, if the BrokingClientPrice call below
      ' failed, the bonded lists above would be empty and ClientPrice would still hold entries
      ' from before the save.
      RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
      RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
      RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
      RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
      RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
      RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
      ' Clear is called with no argument on each Movement_ list, so it cannot drop only the
      ' entries for one product or location. Each of these lists is emptied whole, and every
      ' reader of any of them reloads afterwards.
      RENNONOR.DataLayer.Movement.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
      RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
      ' The Product and ProductPrice lists sit at their sorted places in the middle of the set,
      ' not first. A throw from any earlier call, such as one of the bonded, broking or movement
      ' lines, stops the method before these lines run, and these lists keep what they held before
      ' the save.
      RENNONOR.DataLayer.Product.CacheItemList.Clear
      RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear
      RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear
      RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
      RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear
      RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear
      RENNONOR.DataLayer.Product_List.CacheItemList.Clear
      RENNONOR.DataLayer.Product_Search.CacheItemList.Clear
      RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
      RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear
      RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
      RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear
      ' ProductPrice_validImport is spelled with a lower-case v, while SupplierPrice_ValidImport
      ' further down uses a capital. Visual Basic binds identifiers without regard to case, so the
      ' difference does not affect which list is cleared. It only matters to someone searching the
      ' source with case turned on.
      RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
      RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
      ' StockTake and Stocktake differ only in the case of one letter, which Visual Basic ignores
      ' when it binds names. Whichever spelling is used, each name must still match a type in
      ' RENNONOR.DataLayer, or the project fails to compile.
      RENNONOR.DataLayer.StockTake.CacheItemList.Clear
      RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
      RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
      RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
      ' A new list belongs at its sorted place, here and at the same place in the delete method.
      ' Appending it at the end would still clear it, but the two methods could no longer be
      ' checked against each other position by position.
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear

    End Sub

    ''' <summary>
    ''' This clears exactly the same lists, in the same order, as ExpireSaveRelatedCache. With the
    ''' two sets kept equal, a deleted price leaves behind no list that a saved price would have
    ''' emptied. A list added to or removed from one method belongs in the other as well.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

      ' As in the save method, an exception from any call here stops the rest, and the lists below
      ' it stay as they were.
      RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
      ' Each line here pairs with the line in the same position in the save method. Reading the
      ' two methods side by side is the quickest way to spot a list that is present in one and
      ' missing from the other.
      RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseDutyDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
      RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
      RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear
      RENNONOR.DataLayer.BrokingClientPrice.CacheItemList.Clear
      RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear
      RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear
      RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear
      RENNONOR.DataLayer.ClientPriceGroupPrice.CacheItemList.Clear
      RENNONOR.DataLayer.Movement.CacheItemList.Clear
      ' No lock is held across this run of calls, so the set is not emptied as one step. Code on
      ' another thread can reload a list cleared near the top while a list further down still
      ' holds entries read before the delete.
      RENNONOR.DataLayer.Movement_BrokingStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_LocationStockList.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear
      RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
      RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
      RENNONOR.DataLayer.Product.CacheItemList.Clear
      RENNONOR.DataLayer.Product_AgedStockReport.CacheItemList.Clear
      RENNONOR.DataLayer.Product_ByClientID.CacheItemList.Clear
      RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear
      RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear
      RENNONOR.DataLayer.Product_LabelList.CacheItemList.Clear
      RENNONOR.DataLayer.Product_List.CacheItemList.Clear
      RENNONOR.DataLayer.Product_Search.CacheItemList.Clear
      RENNONOR.DataLayer.Product_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.ProductItemCost_List.CacheItemList.Clear
      RENNONOR.DataLayer.ProductPrice.CacheItemList.Clear
      RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear
      RENNONOR.DataLayer.ProductPrice_List.CacheItemList.Clear
      ' This keeps the same lower-case spelling as the matching save line. A search for either
      ' spelling therefore finds both lines, while a case-sensitive search for ValidImport would
      ' miss them both.
      RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear
      RENNONOR.DataLayer.ProductSelection.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderCreditLine.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryCheckInList.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_DeliveryList.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_List.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheItemList.Clear
      RENNONOR.DataLayer.PurchaseOrderLine_StockReturnList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear
      ' The spelling matches the save method letter for letter, GridLIst included, which keeps the
      ' side-by-side comparison exact.
      RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear
      RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear
      ' Nothing here checks whether a list already holds entries before clearing it. Calling this
      ' method twice in a row runs every Clear again, and the second pass finds the lists already
      ' empty, so the end state is the same.
      RENNONOR.DataLayer.StockTake.CacheItemList.Clear
      RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_List.CacheItemList.Clear
      RENNONOR.DataLayer.StocktakeItem_Totals.CacheItemList.Clear
      RENNONOR.DataLayer.StockTarget.CacheItemList.Clear
      RENNONOR.DataLayer.StockTarget_List.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_List.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear
      ' If this last call returns without throwing, every list named in the method has been
      ' cleared once. Any of them may already have been refilled by a reader in the meantime, so
      ' emptiness is not guaranteed at the moment the method ends.
      RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear

    End Sub

  End Class

End Namespace
