' An empty class that declares no members.
Namespace DAL.Silos.PurchaseOrderLine_DeliveryCheckInList
Public Class CacheExpiry
End Class
End Namespace
