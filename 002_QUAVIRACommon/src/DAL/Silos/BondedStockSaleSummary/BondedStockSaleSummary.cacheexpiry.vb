' Declares an empty CacheExpiry class with no members.
Namespace DAL.Silos.BondedStockSaleSummary
Public Class CacheExpiry

End Class
End Namespace
