' Holds shared cache entries for four filter combo boxes and decides whether they can all be
' reused. IsValid checks only the combo boxes whose permission is Enabled. For each of those, a
' missing entry, an entry the data layer no longer holds or one past its expiry makes the whole
' check fail. Stale entries are cleared along the way, so callers must refill them before IsValid
' can return True again.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace ClientStatement.List
Module FILTER_PANEL_DATA


    ''' <summary>
    ''' Module-level, so one value is shared by every caller; Nothing means no cached list has been
    ''' stored yet.
    ''' </summary>
    Public Property ClientTypeID_CACHEITEM As CacheItem

    Public Property AccountManagerUID_CACHEITEM As CacheItem

    Public Property LastSaleLocationID_CACHEITEM As CacheItem

    Public Property FilterDirectDebitScheduleTypeID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Checks if the filter panel cache data is valid and useable.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        ' Combo boxes that are not Enabled are skipped, so their cache items may stay Nothing
        ' without failing the check.
        If DirectCast(fields.ClientTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If ClientTypeID_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both operands, so ExpiryDateTime is read even when the cache is gone;
            ' an expiry equal to Date.Now already counts as expired.
            If Not DataLayer.ClientType.CacheExists(ClientTypeID_CACHEITEM.CacheItemID) Or ClientTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DirectCast(fields.AccountManagerUIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If AccountManagerUID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) Or AccountManagerUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AccountManagerUID_CACHEITEM = Nothing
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
        If DirectCast(fields.FilterDirectDebitScheduleTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If FilterDirectDebitScheduleTypeID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DirectDebitScheduleType.CacheExists(FilterDirectDebitScheduleTypeID_CACHEITEM.CacheItemID) Or FilterDirectDebitScheduleTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterDirectDebitScheduleTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Reached only when every Enabled combo box has a live, unexpired cache item.
        Return True
    End Function

End Module
End Namespace
