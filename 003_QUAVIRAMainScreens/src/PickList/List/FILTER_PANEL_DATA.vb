Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace PickList.List
''' <summary>
''' Module state, shared by every instance of this screen.
''' </summary>
Module FILTER_PANEL_DATA

    Public Property FromLocationID_CACHEITEM As CacheItem

    Public Property ToLocationID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Only combo boxes whose current permission is Enabled are checked. An item that is missing,
    ''' no longer known to the data layer, or expiring at or before now fails. A stale item is
    ''' cleared so the next RefreshMainFilters fetches it again. The check stops at the first
    ''' failure, so To is not examined when From fails.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        If DirectCast(fields.FromLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If FromLocationID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Location_SimpleList.CacheExists(FromLocationID_CACHEITEM.CacheItemID) Or FromLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FromLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DirectCast(fields.ToLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If ToLocationID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Location_SimpleList.CacheExists(ToLocationID_CACHEITEM.CacheItemID) Or ToLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ToLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
