' Declares an empty class for this silo; it has no members.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.SupplierPrice_InvalidImport
  Public Class CacheExpiry

  End Class
End Namespace
