' Empties the data layer's WooCommerceExport_Tag cache list. It is one shared method and keeps no
' state of its own.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceImport_Tag

Public Class CacheExpiry

#Region " Expire Cache Items "

    Public Shared Sub ExpireSaveRelatedCache()
        DAL.Helpers.Extensions.Clear(Of Silos.WooCommerceExport_Tag.CacheItem)(RENNONOR.DataLayer.WooCommerceExport_Tag.CacheItemList)
    End Sub

#End Region

End Class

End Namespace
