Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace BrokingBondedStock.List
  Module FILTER_PANEL_DATA

    Public Property LocationID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Checks the location cache only while the combo box is Enabled; otherwise it reports valid. A
    ''' missing cache, one the data layer no longer holds, or one whose expiry time is now or
    ''' earlier reports invalid. A stale cache is dropped, so the next check fails as well.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If DirectCast(fields.LocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
        If LocationID_CACHEITEM Is Nothing Then Return False
        If Not RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) OrElse LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          LocationID_CACHEITEM = Nothing
          Return False
        End If
      End If
      Return True
    End Function

  End Module
End Namespace
