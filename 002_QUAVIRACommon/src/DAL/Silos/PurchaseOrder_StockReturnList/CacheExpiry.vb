' Declares an empty CacheExpiry class for this silo, with no members.
Namespace DAL.Silos.PurchaseOrder_StockReturnList

Public Class CacheExpiry

End Class

End Namespace
