' Declares a CacheExpiry class in the Movement_BrokingStock silo namespace.
Namespace DAL.Silos.Movement_BrokingStock
Public Class CacheExpiry

End Class
End Namespace
