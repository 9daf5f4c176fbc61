Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace Action.List
  ''' <summary>
  ''' Module members are shared, so the three cache items below hold one value for the whole
  ''' application. Every caller reads and clears the same ones.
  ''' </summary>
  Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Each property holds the cache entry behind one filter combo box. ActionFilterID is checked
    ''' against ActionFilter, and the two user IDs are checked against DBUser_SimpleList.
    ''' </summary>
    Public Property ActionFilterID_CACHEITEM As CacheItem
    Public Property ActionByUID_CACHEITEM As CacheItem
    Public Property AccountManagerUID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when every filter combo box whose permission is Enabled has a cache item
    ''' that is set, still exists in the data layer and has not expired. Combo boxes with any other
    ''' permission are skipped. Checks run in order and stop at the first failure, so a stale item
    ''' further down stays set until a later call reaches it.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If DirectCast(fields.ActionFilterIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If ActionFilterID_CACHEITEM Is Nothing Then Return False
        ' An expiry equal to Date.Now already counts as expired because the test is <=. Clearing
        ' the item makes the next call fail at once on the Nothing check.
        If Not RENNONOR.DataLayer.ActionFilter.CacheExists(ActionFilterID_CACHEITEM.CacheItemID) OrElse ActionFilterID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ActionFilterID_CACHEITEM = Nothing
          Return False
        End If
      End If
      If DirectCast(fields.ActionByUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If ActionByUID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(ActionByUID_CACHEITEM.CacheItemID) OrElse ActionByUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          ActionByUID_CACHEITEM = Nothing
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
      Return True
    End Function

  End Module
End Namespace
