' Keeps one module-wide cache reference for the sales order grid. IsValid checks it against the
' data layer and its expiry time.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientStatement.Details
Friend Module ClientStatementSalesOrderGrid_DATA
  Public Property CacheItem As CacheItem

  ''' <summary> Validates the DATA. </summary>
  ''' <returns> True if valid </returns>
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    If Not DataLayer.ClientStatementSalesOrder.CacheExists(CacheItem.CacheItemID) _
      OrElse CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function

End Module
End Namespace
