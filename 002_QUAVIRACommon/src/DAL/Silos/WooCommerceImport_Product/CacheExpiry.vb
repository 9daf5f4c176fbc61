' Empties the WooCommerceExport_Product cache list. API.Save calls it in its Finally block after
' every save attempt.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_Product

Public Class CacheExpiry

#Region " Expire Cache Items "

    Public Shared Sub ExpireSaveRelatedCache()
        DAL.Helpers.Extensions.Clear(Of Silos.WooCommerceExport_Product.CacheItem)(RENNONOR.DataLayer.WooCommerceExport_Product.CacheItemList)
    End Sub

#End Region

End Class

End Namespace
