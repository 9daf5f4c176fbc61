' Empty class; Get itself drops items whose ExpiryDateTime has passed.
Namespace DAL.Silos.BondedStockSaleSummary_Search

    Public Class CacheExpiry

    End Class

End Namespace
