' Keeps one module-wide cache reference for the receipt grid and reports whether it is still
' usable.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientStatement.Details
Friend Module ClientStatementReceiptGrid_DATA
  Public Property CacheItem As CacheItem

  ''' <summary> Validates the DATA. </summary>
  ''' <returns> True if valid </returns>
  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False

    If Not DataLayer.ClientStatementReceipt.CacheExists(CacheItem.CacheItemID) _
      OrElse CacheItem.ExpiryDateTime <= Date.Now Then
      ' Clearing the item here makes later calls return False at once, without asking the data
      ' layer again.
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function

End Module
End Namespace
