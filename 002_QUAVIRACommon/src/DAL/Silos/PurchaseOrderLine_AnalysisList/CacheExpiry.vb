' Declares an empty CacheExpiry class beside the analysis list cache types.
Namespace DAL.Silos.PurchaseOrderLine_AnalysisList
Public Class CacheExpiry
End Class
End Namespace
