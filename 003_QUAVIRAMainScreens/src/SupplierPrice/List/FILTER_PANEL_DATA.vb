' Keeps one cache item for each of four filter combo boxes and decides whether the cached lookups
' behind the enabled filters can all be reused. IsValid checks each combo box whose current
' permission is Enabled. For each one, the matching cache item must be set, must still exist in
' its data-layer cache, and must expire later than now. A stale item is set to Nothing before the
' method returns False. Combo boxes that are not Enabled are skipped, so their items may be
' Nothing or stale while the result is True.
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Security

Namespace SupplierPrice.List
Module FILTER_PANEL_DATA
  Public Property StockTypeID_CACHEITEM As CacheItem
  Public Property SupplierQuoteID_CACHEITEM As CacheItem
  Public Property ProductTypeID_CACHEITEM As CacheItem
  Public Property ProducerID_CACHEITEM As CacheItem

  ''' <summary>
  ''' Checks run in a fixed order and stop at the first failure, so items after a failing one are
  ''' neither tested nor cleared.
  ''' </summary>
  Public Function IsValid(ByVal fields As Fields) As Boolean

    If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
      If StockTypeID_CACHEITEM Is Nothing Then
        Return False
      Else
        ' Or does not short-circuit, so CacheExists is called even when the expiry test already
        ' fails; an expiry equal to now counts as expired, e.g. expiry 10:00 and now 10:00 gives
        ' stale.
        If RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) = False Or StockTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ' Clearing the item makes the next call fail at the Nothing check without asking the
          ' data layer again.
          StockTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If
    If fields.SupplierQuoteIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
      If SupplierQuoteID_CACHEITEM Is Nothing Then
        Return False
      Else
        If RENNONOR.DataLayer.SupplierQuote.CacheExists(SupplierQuoteID_CACHEITEM.CacheItemID) = False Or SupplierQuoteID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          SupplierQuoteID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If
    If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
      If ProductTypeID_CACHEITEM Is Nothing Then
        Return False
      Else
        If RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProductTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If
    ' Same rule as above: an enabled filter whose item is Nothing is always invalid.
    If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
      If ProducerID_CACHEITEM Is Nothing Then
        Return False
      Else
        If RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProducerID_CACHEITEM = Nothing
          Return False
        End If
      End If
    End If

    ' Reached only when every Enabled filter has a live cache item, or when no filter is Enabled.
    Return True
  End Function
End Module
End Namespace
