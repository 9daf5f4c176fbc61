' Keeps module-level cache items for the contact log list's filter combo boxes and decides whether
' they can still be used. IsValid checks a filter only when its combo box permission is Exists;
' other filters are skipped. A missing, unknown or expired item makes it return False, and a stale
' item is set to Nothing. Checks run in a fixed order and stop at the first failure, so later
' items are not examined or cleared on that call.
Imports QUAVIRA.Common.Helpers

Namespace ContactLog.List

    Friend Module FILTER_PANEL_DATA

        ''' <summary>Filter Panel - AddedBy</summary>
        Public Property AddedByUID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>Filter Panel - AccountManagerUID</summary>
        Public Property AccountManagerUID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>Filter Panel - Status</summary>
        Public Property ContactLogStatusID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>Filter Panel - Action By</summary>
        Public Property ActionByUID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when every permitted filter has a live cache entry. For example, if
        ''' Status is Exists and its item expired a second ago, that item is cleared, False is
        ''' returned, and ActionBy is left unchecked.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            ' AddedByUID
            If fields.AddedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Exists Then
                ' A permitted filter with no cache item yet counts as invalid. The Nothing test
                ' comes first, so the member access below only runs on an item that is set.
                If AddedByUID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides. An item whose expiry equals DateTime.Now counts as
                ' expired.
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AddedByUID_CACHEITEM.CacheItemID) Or AddedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AddedByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' AccountManagerUID
            If fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Exists Then
                If AccountManagerUID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) Or AccountManagerUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AccountManagerUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' ContactLogStatusID
            If fields.ContactLogStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Exists Then
                If ContactLogStatusID_CACHEITEM Is Nothing Then Return False
                ' Status is checked against the contact log status cache, while the three user
                ' filters use the user simple list cache.
                If Not RENNONOR.DataLayer.ContactLogStatus.CacheExists(ContactLogStatusID_CACHEITEM.CacheItemID) Or ContactLogStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ContactLogStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' ActionByUID
            If fields.ActionByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Exists Then
                If ActionByUID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(ActionByUID_CACHEITEM.CacheItemID) Or ActionByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ActionByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module

End Namespace
