' Declares an empty CacheExpiry class for this silo, with no members.
Namespace DAL.Silos.Address_List
Public Class CacheExpiry
End Class
End Namespace
