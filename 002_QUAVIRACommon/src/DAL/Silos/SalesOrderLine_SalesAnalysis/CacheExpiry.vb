' Declares an empty CacheExpiry class in the SalesOrderLine_SalesAnalysis namespace.
Namespace DAL.Silos.SalesOrderLine_SalesAnalysis
Public Class CacheExpiry
End Class
End Namespace
