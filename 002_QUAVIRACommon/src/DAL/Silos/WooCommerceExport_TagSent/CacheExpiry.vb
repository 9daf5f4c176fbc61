' Empties the product-tag and tag export cache lists, so results cached before the tag-sent
' process are discarded.
Namespace DAL.Silos.WooCommerceExport_TagSent
  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

      Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductTag.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_Tag.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
