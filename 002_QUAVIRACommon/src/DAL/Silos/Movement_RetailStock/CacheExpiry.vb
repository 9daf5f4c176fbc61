' Cache expiry class for the retail stock silo; it declares no members.
Namespace DAL.Silos.Movement_RetailStock
Public Class CacheExpiry

End Class
End Namespace
