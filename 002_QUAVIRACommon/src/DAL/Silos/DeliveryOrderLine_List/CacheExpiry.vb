' Declares an empty class with no members or behaviour.
Namespace DAL.Silos.DeliveryOrderLine_List
Public Class CacheExpiry

End Class
End Namespace
