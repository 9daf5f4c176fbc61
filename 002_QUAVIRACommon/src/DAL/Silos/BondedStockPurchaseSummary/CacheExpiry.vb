' Declares an empty CacheExpiry class with no members of its own.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.BondedStockPurchaseSummary

Public Class CacheExpiry
End Class

End Namespace
