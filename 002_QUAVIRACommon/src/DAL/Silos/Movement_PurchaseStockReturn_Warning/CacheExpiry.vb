' Holds ExpireProcessRelatedCache, which API.Execute calls after each run; its body is empty.
Namespace DAL.Silos.Movement_PurchaseStockReturn_Warning
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
    End Sub

End Class
End Namespace
