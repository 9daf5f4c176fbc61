' Holds the cache entry behind the client price group filter and reports whether it is still
' usable. A caller stores the entry in the property, then calls IsValid before relying on it.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace ClientPriceGroup.List

Module FILTER_PANEL_DATA
    Public Property ClientPriceGroupID_CACHEITEM As CacheItem


    Public Function IsValid(fields As Fields) As Boolean

        ' The cache is checked only when the filter combo box has full permission. Any other
        ' permission returns True without looking at the entry.
        If fields.ClientPriceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Full Then

            If ClientPriceGroupID_CACHEITEM Is Nothing Then
                Return False
            End If

            ' Compare returning less than 1 means the expiry is at or before now. A stale entry is
            ' set to Nothing, so later calls keep returning False until a new entry is stored.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheExists(ClientPriceGroupID_CACHEITEM.CacheItemID) _
            Or DateTime.Compare(ClientPriceGroupID_CACHEITEM.ExpiryDateTime, DateTime.Now) < 1 Then
                ClientPriceGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module

End Namespace
