Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace BondedPickList.Details
  ''' <summary>
  ''' Holds cache handles for the producer and supplier filter lists at module level. They are
  ''' shared by every caller and kept between calls until cleared here or replaced from outside.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property ProducerID_CACHEITEM As CacheItem
    Public Property SupplierID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns False as soon as an Enabled filter combo box has no cache item, or has one the data
    ''' layer no longer holds, or one whose expiry is at or before now. A stale item is also
    ''' cleared. Combo boxes in any other permission state are not checked. Because the producer
    ''' check runs first, a producer failure returns before the supplier item is examined or
    ''' cleared.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If DirectCast(fields.ProducerIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If ProducerID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) OrElse ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ProducerID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If DirectCast(fields.SupplierIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If SupplierID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Supplier_SimpleList.CacheExists(SupplierID_CACHEITEM.CacheItemID) OrElse SupplierID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          SupplierID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module
End Namespace
