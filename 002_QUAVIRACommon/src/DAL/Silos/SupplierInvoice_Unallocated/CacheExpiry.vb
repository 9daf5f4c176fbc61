' Declares a CacheExpiry type for this namespace with no members.
Namespace DAL.Silos.SupplierInvoice_Unallocated
Public Class CacheExpiry
End Class
End Namespace
