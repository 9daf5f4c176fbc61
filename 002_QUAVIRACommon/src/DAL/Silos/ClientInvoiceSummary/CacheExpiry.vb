' Declares an empty CacheExpiry class for ClientInvoiceSummary with no members.
Namespace DAL.Silos.ClientInvoiceSummary
Public Class CacheExpiry
End Class
End Namespace
