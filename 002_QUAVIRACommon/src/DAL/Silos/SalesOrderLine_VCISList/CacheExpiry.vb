' Declares a CacheExpiry class that has no members.
Namespace DAL.Silos.SalesOrderLine_VCISList
Public Class CacheExpiry

End Class
End Namespace
