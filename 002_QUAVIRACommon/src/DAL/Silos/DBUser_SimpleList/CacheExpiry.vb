' Declares an empty class for this silo; it has no members to call.
Namespace DAL.Silos.DBUser_SimpleList
Public Class CacheExpiry

End Class
End Namespace
