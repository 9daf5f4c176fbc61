' Declares an empty CacheExpiry class for the purchase-order line search.
Namespace DAL.Silos.PurchaseOrderLine_Search
Public Class CacheExpiry

End Class
End Namespace
