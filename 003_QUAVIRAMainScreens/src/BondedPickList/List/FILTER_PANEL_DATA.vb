Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace BondedPickList.List
  ''' <summary>
  ''' Holds the cache entries behind the three filter drop-downs of the bonded pick list screen and
  ''' reports whether they can still be used. IsValid checks a drop-down's entry only when that
  ''' control's permission is Enabled, and returns False when an entry is missing, unknown to its
  ''' data-layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Module properties are shared, so every instance of this screen in the process sees the same
    ''' entries.
    ''' </summary>
    Public Property BondedPickListTypeID_CACHEITEM As CacheItem
    Public Property FromLocationID_CACHEITEM As CacheItem
    Public Property ToLocationID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean
      If DirectCast(fields.BondedPickListTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If BondedPickListTypeID_CACHEITEM Is Nothing Then Return False
        ' Checks stop at the first failure: an expired type entry is cleared and False returned,
        ' leaving the From and To entries unchecked until a later call. A combo without Enabled
        ' permission is skipped, so a Nothing entry there can still give True.
        If Not RENNONOR.DataLayer.BondedPickListType.CacheExists(BondedPickListTypeID_CACHEITEM.CacheItemID) OrElse BondedPickListTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          BondedPickListTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If DirectCast(fields.FromLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If FromLocationID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Location_SimpleList.CacheExists(FromLocationID_CACHEITEM.CacheItemID) OrElse FromLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          FromLocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If DirectCast(fields.ToLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If ToLocationID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Location_ByBondedPickListType.CacheExists(ToLocationID_CACHEITEM.CacheItemID) OrElse ToLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ToLocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module
End Namespace
