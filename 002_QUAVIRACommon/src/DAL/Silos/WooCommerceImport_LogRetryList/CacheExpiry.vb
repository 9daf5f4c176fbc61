' Declares the retry-list silo's CacheExpiry class, which has no members.
Namespace DAL.Silos.WooCommerceImport_LogRetryList

Public Class CacheExpiry
End Class

End Namespace
