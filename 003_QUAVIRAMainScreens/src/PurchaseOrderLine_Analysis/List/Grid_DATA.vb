' Reports whether the cached grid result set is still usable. A missing item fails; one whose
' cache entry is gone or whose expiry has passed is cleared before failing.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderLine_Analysis.List
Friend Module Grid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.PurchaseOrderLine_AnalysisList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
