' Checks whether the filter panel's cached lookup lists can still be reused. Four module-level
' cache items, one per filter combo box, persist between calls. IsValid inspects only the combos
' whose current permission type is Filtered and ignores the rest. For each inspected combo, the
' cache item must be set, must still exist in its data-layer cache and must not have expired.
' Otherwise that stale item is cleared and IsValid returns False without checking the remaining
' combos.
Namespace BrokingClientPrice.List

Module FILTER_PANEL_DATA

    Public Property ProductTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductSubCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        'Select Cache Items
        If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filtered Then
            If ProductTypeID_CACHEITEM Is Nothing Then Return False
            ' Either test alone fails the check, and an item whose expiry equals the current time
            ' already counts as expired because of <=.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ' Once cleared, the item makes later calls return False at the Nothing test,
                ' without asking the data layer, until a new item is assigned.
                ProductTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filtered Then
            If ProductCategoryID_CACHEITEM Is Nothing Then Return False
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filtered Then
            If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductSubCategoryID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Filtered Then
            If ProducerID_CACHEITEM Is Nothing Then Return False
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProducerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module

End Namespace
