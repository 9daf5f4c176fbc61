' Empties the export-category cache list after the clear-category process, discarding results
' cached before it.
Namespace DAL.Silos.WooCommerceImport_ClearCategory
  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

      Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_Category.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
