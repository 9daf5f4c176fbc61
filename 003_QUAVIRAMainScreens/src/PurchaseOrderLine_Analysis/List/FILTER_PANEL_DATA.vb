' Checks whether the cached lookup data behind the filter panel's two combo boxes can still be
' reused. A cache item is checked only when its combo box is read-write. A missing, vanished or
' expired item makes the check fail, and a vanished or expired one is also cleared, so the next
' call sees Nothing.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace PurchaseOrderLine_Analysis.List
Friend Module FILTER_PANEL_DATA

    Public Property ProducerID_CACHEITEM As CacheItem
    Public Property OrderStatusID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        ' Combo boxes without read-write permission never fail the check, so their cache item is
        ' not looked at.
        If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.AllowReadWrite Then
            If ProducerID_CACHEITEM Is Nothing Then Return False
            ' Expiry is inclusive: an item whose ExpiryDateTime equals the current time already
            ' counts as stale.
            If Not RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProducerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.OrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.AllowReadWrite Then
            If OrderStatusID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.PurchaseOrderStatus.CacheExists(OrderStatusID_CACHEITEM.CacheItemID) Or OrderStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OrderStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function


End Module
End Namespace
