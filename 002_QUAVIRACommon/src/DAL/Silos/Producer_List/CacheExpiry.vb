' Declares CacheExpiry, an empty class with no members.
Namespace DAL.Silos.Producer_List
  Public Class CacheExpiry
  End Class
End Namespace
