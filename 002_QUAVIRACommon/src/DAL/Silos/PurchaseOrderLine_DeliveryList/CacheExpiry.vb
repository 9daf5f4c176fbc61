' Declares an empty class with no members in the delivery list namespace.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.PurchaseOrderLine_DeliveryList
Public Class CacheExpiry
End Class

End Namespace
