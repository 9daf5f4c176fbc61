' Declares a class with no members, so it adds no behaviour.
Namespace DAL.Silos.SupplierPrice_ValidImport
Public Class CacheExpiry

End Class
End Namespace
