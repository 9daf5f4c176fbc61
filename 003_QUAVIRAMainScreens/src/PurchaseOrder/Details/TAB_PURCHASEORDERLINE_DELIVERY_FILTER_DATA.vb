Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder.Details
Module TAB_PURCHASEORDERLINE_DELIVERY_FILTER_DATA

    Public Property DeliveryStatusID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Checks if the filter panel cache data is valid and useable. Only combos whose permission is Enabled are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If DirectCast(fields.PurchaseOrderLine_Delivery_DeliveryStatusIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If DeliveryStatusID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.DeliveryStatus.CacheExists(DeliveryStatusID_CACHEITEM.CacheItemID) Or DeliveryStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DeliveryStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
