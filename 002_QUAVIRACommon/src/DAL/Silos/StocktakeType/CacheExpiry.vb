' Declares no members, so it carries no data or behaviour.
Namespace DAL.Silos.StocktakeType
Public Class CacheExpiry

End Class
End Namespace
