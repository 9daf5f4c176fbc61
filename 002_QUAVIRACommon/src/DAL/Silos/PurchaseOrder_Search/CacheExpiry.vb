' Declares the CacheExpiry class for this namespace, with no members.
Namespace DAL.Silos.PurchaseOrder_Search
    Public Class CacheExpiry

    End Class
End Namespace
