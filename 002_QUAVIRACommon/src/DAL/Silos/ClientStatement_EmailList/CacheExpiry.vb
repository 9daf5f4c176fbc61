' Declares an empty CacheExpiry class for the email list namespace.
Namespace DAL.Silos.ClientStatement_EmailList
Public Class CacheExpiry

End Class
End Namespace
