' Declares a class with no members in this namespace.
Namespace DAL.Silos.Movement_TotalStockList
Public Class CacheExpiry

End Class
End Namespace
