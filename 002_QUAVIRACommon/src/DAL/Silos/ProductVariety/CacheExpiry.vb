Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ProductVariety
''' <summary>
''' Clears the cached lists that ProductVariety changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.ProductVariety.CacheItemList.Clear()
    End Sub

    Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.ProductVariety.CacheItemList.Clear()
    End Sub

End Class
End Namespace
