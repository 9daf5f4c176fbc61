' Declares an empty CacheExpiry class in this silo's namespace.
Namespace DAL.Silos.Client_DirectDebitList

    Public Class CacheExpiry

    End Class


End Namespace
