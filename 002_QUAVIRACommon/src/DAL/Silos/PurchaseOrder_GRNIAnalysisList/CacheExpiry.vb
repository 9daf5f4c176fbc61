' Declares CacheExpiry for this silo with no members, so it does nothing.
Namespace DAL.Silos.PurchaseOrder_GRNIAnalysisList
Public Class CacheExpiry
End Class
End Namespace
