' Tracks the supplier price grid's own cache item and three related lookup cache items; IsValid
' reports whether they can all be reused. The grid item is required, so Nothing returns False. The
' three lookup items are optional: Nothing is accepted, and only assigned items must still exist
' and be unexpired. Any stale item is reset to Nothing before False is returned, and checking
' stops at the first failure.
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DataSet
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Security

Namespace SupplierPrice.List
Module Grid_DATA
  Public Property CacheItem As CacheItem
  Public Property SupplierID_CACHEITEM As CacheItem
  Public Property SupplierQuoteID_CACHEITEM As CacheItem
  Public Property ProductID_CACHEITEM As CacheItem

  Public Function IsValid() As Boolean

    'If not assigned value or cacheitem is expired return false
    If CacheItem Is Nothing Then
      Return False
    Else
      ' Both conditions are evaluated; an item expiring exactly now is treated as expired.
      If RENNONOR.DataLayer.SupplierPrice_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
    End If


    'Test each associate combobox cacheitem
    'If they are assigned and expired return false
    If SupplierID_CACHEITEM IsNot Nothing Then
      If RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) = False Or SupplierID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        SupplierID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If SupplierQuoteID_CACHEITEM IsNot Nothing Then
      If RENNONOR.DataLayer.SupplierQuote.CacheExists(SupplierQuoteID_CACHEITEM.CacheItemID) = False Or SupplierQuoteID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        SupplierQuoteID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If ProductID_CACHEITEM IsNot Nothing Then
      If RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) = False Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProductID_CACHEITEM = Nothing
        Return False
      End If
    End If


    ' True here means the grid item is live and each assigned lookup item is live.
    Return True

  End Function

End Module
End Namespace
