' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.Product_AgedStockReport
Public Class CacheExpiry

End Class
End Namespace
