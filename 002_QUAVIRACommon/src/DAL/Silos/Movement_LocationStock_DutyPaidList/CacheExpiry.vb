' Declares an empty CacheExpiry class in the duty-paid list namespace.
Namespace DAL.Silos.Movement_LocationStock_DutyPaidList
Public Class CacheExpiry

End Class
End Namespace
