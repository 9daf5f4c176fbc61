Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL

Namespace DAL.Silos.Address_SalesOrderInvoiceList

  Partial Public Class CacheExpiry

  End Class

End Namespace
