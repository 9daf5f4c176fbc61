' Empties the cached item lists of two import silos on RENNONOR.DataLayer after the delete-import
' process runs.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Namespace DAL.Silos.ProductPriceImport_Delete
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

        RENNONOR.DataLayer.ProductPrice_InvalidImport.CacheItemList.Clear()
        RENNONOR.DataLayer.ProductPrice_validImport.CacheItemList.Clear()

    End Sub

End Class
End Namespace
