' Declares an empty CacheExpiry class for the Product_SimpleList namespace, with no members.
Imports System.Data.SqlClient

Namespace DAL.Silos.Product_SimpleList
Public Class CacheExpiry

End Class

End Namespace
