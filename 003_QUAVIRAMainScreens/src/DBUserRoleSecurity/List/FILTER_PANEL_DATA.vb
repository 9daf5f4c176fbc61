Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework

Namespace DBUserRoleSecurity.List
''' <summary>
''' Module members are shared, so these two cached lists are common to every open copy of the list
''' screen.
''' </summary>
Module FILTER_PANEL_DATA

    Public Property UserRoleID_CACHEITEM As CacheItem

    Public Property SecurityGroupID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Whether the filter combos' cached lists are still there and unexpired; only combos the user may use are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        ' A combo that is not Enabled is skipped, so its list may be missing or stale without
        ' failing the check.
        If DirectCast(fields.UserRoleIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If UserRoleID_CACHEITEM Is Nothing Then Return False
            ' A stale entry is set to Nothing before False is returned, so later checks also fail
            ' until the lists are reloaded.
            If Not DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) Or UserRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                UserRoleID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If DirectCast(fields.SecurityGroupIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If SecurityGroupID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DBSecurityGroup.CacheExists(SecurityGroupID_CACHEITEM.CacheItemID) Or SecurityGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SecurityGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
