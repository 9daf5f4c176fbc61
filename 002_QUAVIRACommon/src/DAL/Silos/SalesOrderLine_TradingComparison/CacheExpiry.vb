' Declares an empty class in the same namespace as the cache API.
Namespace DAL.Silos.SalesOrderLine_TradingComparison
Public Class CacheExpiry
End Class
End Namespace
