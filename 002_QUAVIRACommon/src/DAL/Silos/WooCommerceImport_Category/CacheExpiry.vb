' Empties the export-category cache list after a category save, dropping results cached before it.
Namespace DAL.Silos.WooCommerceImport_Category
  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

      Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_Category.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
