' Declares a class with no members, so it holds no state.
Namespace DAL.Silos.ServerEdition
Public Class CacheExpiry

End Class
End Namespace
