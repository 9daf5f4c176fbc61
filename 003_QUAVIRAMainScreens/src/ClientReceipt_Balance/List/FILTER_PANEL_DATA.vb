Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace ClientReceipt_Balance.List
''' <summary>
''' Module members are shared across the whole process, so these cache items outlive any one screen
''' instance. ShowScreen clears all four before its first Refresh.
''' </summary>
Module FILTER_PANEL_DATA

    Public Property ClientTypeID_CACHEITEM As CacheItem

    Public Property AccountManagerUID_CACHEITEM As CacheItem

    Public Property FilterDirectDebitScheduleTypeID_CACHEITEM As CacheItem

    Public Property LastSaleLocationID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Whether the filter combos' cached lists are still there and unexpired; only combos the user may use are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        ' A combo is checked only when its current permission is Enabled. A combo with any other
        ' permission type never forces a reload.
        If DirectCast(fields.ClientTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If ClientTypeID_CACHEITEM Is Nothing Then Return False
            ' An item is stale when the data layer no longer holds it or its expiry is at or
            ' before now; an item expiring at 10:00 is stale at 10:00. The stale item is cleared,
            ' so later calls fail at the Nothing check. Or evaluates both sides, but the item is
            ' already known not to be Nothing.
            If Not DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) Or ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' The same check repeats for each combo, each against its own data-layer list. The first
        ' failure returns at once, and later combos are not examined.
        If DirectCast(fields.AccountManagerUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If AccountManagerUID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) Or AccountManagerUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AccountManagerUID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DirectCast(fields.FilterDirectDebitScheduleTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If FilterDirectDebitScheduleTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DirectDebitScheduleType.CacheExists(FilterDirectDebitScheduleTypeID_CACHEITEM.CacheItemID) Or FilterDirectDebitScheduleTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterDirectDebitScheduleTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DirectCast(fields.LastSaleLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If LastSaleLocationID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Location_SimpleList.CacheExists(LastSaleLocationID_CACHEITEM.CacheItemID) Or LastSaleLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LastSaleLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' Also returns True when no combo is enabled.
        Return True
    End Function

End Module
End Namespace
