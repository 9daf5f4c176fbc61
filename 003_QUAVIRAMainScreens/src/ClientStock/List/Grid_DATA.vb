' Keeps one module-wide cache handle and reports whether it can still be used, clearing the handle
' when its cache entry no longer exists or has expired.
Imports QUAVIRA.Common.DAL.Framework

Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List

Imports QUAVIRA.Main.Screens.ClientStock.List.Fields

Namespace ClientStock.List
  Friend Module Grid_DATA

    Public Property CacheItem As CacheItem = Nothing

#Region "Public Funcs"

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      ' An expiry time equal to the current time already counts as expired.
      If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheExists(CacheItem.CacheItemID) = False _
      OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        ' Once the handle is cleared, later calls return False at once until a new item is
        ' assigned.
        CacheItem = Nothing
        Return False
      End If

      Return True
    End Function

#End Region

  End Module

End Namespace
