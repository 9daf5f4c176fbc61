' Declares an empty CacheExpiry class for the statement list namespace.
Namespace DAL.Silos.ClientStatement_List
Public Class CacheExpiry

End Class
End Namespace
