' Declares an empty type with no members in this namespace.
Namespace DAL.Silos.Region_SimpleList
    Public Class CacheExpiry
    End Class
End Namespace
