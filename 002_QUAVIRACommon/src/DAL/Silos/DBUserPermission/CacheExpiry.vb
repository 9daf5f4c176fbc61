' Declares an empty CacheExpiry class, with no methods, for this silo.
Namespace DAL.Silos.DBUserPermission
Public Class CacheExpiry

#Region "Methods"

#End Region

End Class
End Namespace
