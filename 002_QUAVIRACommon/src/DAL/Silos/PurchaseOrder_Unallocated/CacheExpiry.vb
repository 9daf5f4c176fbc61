' Declares an empty cache-expiry class for the unallocated purchase order silo.
Namespace DAL.Silos.PurchaseOrder_Unallocated
Public Class CacheExpiry

End Class
End Namespace
