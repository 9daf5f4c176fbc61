' Declares an empty class with no members in this namespace.
Namespace DAL.Silos.SalesOrderLine_Search
Public Class CacheExpiry
End Class
End Namespace
