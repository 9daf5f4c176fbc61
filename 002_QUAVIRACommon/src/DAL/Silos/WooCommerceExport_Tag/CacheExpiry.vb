' Declares an empty CacheExpiry class in the tag-export namespace, with no members.
Namespace DAL.Silos.WooCommerceExport_Tag
  Public Class CacheExpiry

  End Class
End Namespace
