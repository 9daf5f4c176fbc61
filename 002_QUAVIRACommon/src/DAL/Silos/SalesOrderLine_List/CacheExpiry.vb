' Declares an empty CacheExpiry class with no members or behaviour.
Namespace DAL.Silos.SalesOrderLine_List
Public Class CacheExpiry

End Class
End Namespace
