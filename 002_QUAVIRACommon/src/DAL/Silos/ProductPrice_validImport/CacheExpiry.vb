' Declares an empty CacheExpiry class in the ProductPrice_validImport namespace.
Namespace DAL.Silos.ProductPrice_validImport

Public Class CacheExpiry

End Class
End Namespace
