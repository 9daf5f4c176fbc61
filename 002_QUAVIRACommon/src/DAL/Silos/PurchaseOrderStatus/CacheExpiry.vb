' Declares an empty CacheExpiry class for purchase order status.
Namespace DAL.Silos.PurchaseOrderStatus

Public Class CacheExpiry

End Class

End Namespace
