' Declares a public class with no members, state or behaviour.
Namespace DAL.Silos.StockType
Public Class CacheExpiry

End Class
End Namespace
