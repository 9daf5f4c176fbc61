' Declares an empty CacheExpiry type with only a parameterless constructor.
Option Explicit On

Namespace DAL.Silos.SalesOrderLine_PickList
Public Class CacheExpiry
  Public Sub New()
  End Sub
End Class
End Namespace
