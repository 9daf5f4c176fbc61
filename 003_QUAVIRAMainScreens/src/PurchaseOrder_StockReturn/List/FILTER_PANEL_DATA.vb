Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace PurchaseOrder_StockReturn.List
Module FILTER_PANEL_DATA

    Public Property DeliveryLocationID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Checks if the filter panel cache data is valid and useable. Only combos whose permission is Enabled are checked.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        If DirectCast(fields.DeliveryLocationIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            If DeliveryLocationID_CACHEITEM Is Nothing Then Return False
            If Not DataLayer.Location_SimpleList.CacheExists(DeliveryLocationID_CACHEITEM.CacheItemID) Or DeliveryLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DeliveryLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
