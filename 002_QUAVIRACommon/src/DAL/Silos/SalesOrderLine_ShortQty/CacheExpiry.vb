' Declares an empty CacheExpiry class with no members in this namespace.
Namespace DAL.Silos.SalesOrderLine_ShortQty
    Public Class CacheExpiry
    End Class


End Namespace
