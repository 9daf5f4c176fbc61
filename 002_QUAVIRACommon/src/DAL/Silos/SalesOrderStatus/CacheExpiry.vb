' Declares a CacheExpiry class that has no members.
Namespace DAL.Silos.SalesOrderStatus
Public Class CacheExpiry

End Class
End Namespace
