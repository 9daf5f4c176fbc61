' Empties whole cache lists held on DataLayer once a supplier invoice is saved or deleted. It
' removes every item in each list rather than only the items the change touched.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.SupplierInvoice
    Public Class CacheExpiry

        ''' <summary>
        ''' Called after a save; clears the four supplier invoice lists.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            'clear all cache items

            DataLayer.SupplierInvoice.CacheItemList.Clear()

            DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()

            DataLayer.SupplierInvoice_Unallocated.CacheItemList.Clear()

            DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Called after a delete; clears the same four supplier invoice lists as the save path,
        ''' plus the purchase order lists.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            'clear all cache items

            DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()

            DataLayer.PurchaseOrder.CacheItemList.Clear()

            DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()

            DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()

            DataLayer.PurchaseOrder_List.CacheItemList.Clear()

            DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()

            DataLayer.PurchaseOrder_Search.CacheItemList.Clear()

            DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()

            DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()

            DataLayer.SupplierInvoice.CacheItemList.Clear()

            DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()

            DataLayer.SupplierInvoice_Unallocated.CacheItemList.Clear()

            DataLayer.SupplierInvoiceReconciliation.CacheItemList.Clear()

        End Sub

    End Class
End Namespace
