' Holds the cache items behind the four filter combo boxes of the dispatch list and decides
' whether they can still be reused. IsValid checks a filter only when its combo box permission is
' Available, and skips any filter that is not. An item fails when it is unset, when its cache
' entry no longer exists in the matching data-layer list, or when its expiry time has passed. A
' stale item is cleared so that it has to be loaded again. The properties belong to the module, so
' every caller shares their state.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace SalesOrder_Dispatch.List
    Module FILTER_PANEL_DATA
        'Filters

        Property DispatchLocationID_CACHEITEM As CacheItem
        Property DeliveryLocationID_CACHEITEM As CacheItem
        Property FilterSaleLocationID_CACHEITEM As CacheItem
        Property DeliveryMethodID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns False at the first failing filter, so filters checked later are left untouched
        ''' even if they are also stale. True means every available filter holds a live cache item.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            With fields

                If .DispatchLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Available Then
                    If DispatchLocationID_CACHEITEM Is Nothing Then Return False
                    ' An expiry equal to the current time already counts as expired.
                    If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(DispatchLocationID_CACHEITEM.CacheItemID) Or (DispatchLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                        DispatchLocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If

                If .DeliveryLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Available Then
                    If DeliveryLocationID_CACHEITEM Is Nothing Then Return False
                    If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(DeliveryLocationID_CACHEITEM.CacheItemID) Or (DeliveryLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                        DeliveryLocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If

                If .FilterSaleLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Available Then
                    If FilterSaleLocationID_CACHEITEM Is Nothing Then Return False
                    ' The sale-location filter is checked against the composite location list, not
                    ' the simple list the two location filters above use.
                    If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_CompositeList.CacheExists(FilterSaleLocationID_CACHEITEM.CacheItemID) Or (FilterSaleLocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                        FilterSaleLocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If

                If .DeliveryMethodIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Available Then
                    If DeliveryMethodID_CACHEITEM Is Nothing Then Return False
                    If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DeliveryMethod_List.CacheExists(DeliveryMethodID_CACHEITEM.CacheItemID) Or (DeliveryMethodID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                        DeliveryMethodID_CACHEITEM = Nothing
                        Return False
                    End If
                End If


            End With

            Return True
        End Function

    End Module
End Namespace
