' Declares an empty class; it has no members, state or behaviour.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL

Namespace DAL.Silos.Address_SalesOrderInvoice

  Public Class CacheExpiry

  End Class

End Namespace
