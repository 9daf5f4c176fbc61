' Declares a class with no members, so it holds no state.
Namespace DAL.Silos.SalesOrder_Unallocated
Public Class CacheExpiry

End Class
End Namespace
