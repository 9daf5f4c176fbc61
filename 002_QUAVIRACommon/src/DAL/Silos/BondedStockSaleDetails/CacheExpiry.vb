' Empty class with no members in the BondedStockSaleDetails namespace.
Option Explicit On
Option Strict On

Namespace DAL.Silos.BondedStockSaleDetails

Public Class CacheExpiry

End Class

End Namespace
