Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace Client.List
  ''' <summary>
  ''' Module-level holders for the cache entries behind the three filter combo boxes. Being module
  ''' properties, each has a single value for the whole application, shared by every use of this
  ''' screen.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property ClientTypeID_CACHEITEM As CacheItem
    Public Property AccountManagerUID_CACHEITEM As CacheItem
    Public Property FilterDirectDebitScheduleTypeID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when every filter combo whose permission is Enabled still has usable
    ''' cached lookup data; a combo in any other permission state is skipped. A missing item, one no
    ''' longer in its data-layer cache, or one whose expiry is at or before now gives False. Stale
    ''' items are reset to Nothing, so later calls also fail until new data is stored.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      ' The DirectCast to BaseControl exposes ControlPermissions; it throws if the combo is not a
      ' BaseControl.
      If DirectCast(fields.ClientTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If ClientTypeID_CACHEITEM Is Nothing Then Return False
        ' The <= comparison treats an item expiring exactly now as stale.
        If Not RENNONOR.DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) OrElse ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ClientTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If DirectCast(fields.AccountManagerUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If AccountManagerUID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) OrElse AccountManagerUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          AccountManagerUID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If DirectCast(fields.FilterDirectDebitScheduleTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If FilterDirectDebitScheduleTypeID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.DirectDebitScheduleType.CacheExists(FilterDirectDebitScheduleTypeID_CACHEITEM.CacheItemID) OrElse FilterDirectDebitScheduleTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          FilterDirectDebitScheduleTypeID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module
End Namespace
