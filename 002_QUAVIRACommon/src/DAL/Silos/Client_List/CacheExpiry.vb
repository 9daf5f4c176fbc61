' Declares an empty class, with no members, in the Client_List namespace.
Namespace DAL.Silos.Client_List

Public Class CacheExpiry

End Class

End Namespace
