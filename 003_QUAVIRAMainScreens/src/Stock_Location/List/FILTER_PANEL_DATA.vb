' Holds the cache entries behind the stock-by-location list's filter combo boxes and decides
' whether they can still be reused. IsValid walks the filters in a fixed order and checks only
' those whose combo box has Read permission. For each such filter, the module-level CacheItem must
' be set, must still exist in its data-layer cache, and must not have reached its expiry time. The
' first filter that fails clears its own item and returns False, so the caller can treat the panel
' as needing a reload. True means every readable filter has a live cache entry.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace Stock_Location.List

    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each property stores the cache entry last used for one filter's list. As module members
        ''' they are shared by every caller in the process and persist across form loads until
        ''' IsValid clears one or other code reassigns it.
        ''' </summary>
        Public Property LocationID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductCategoryID_CACHEITEM As CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As CacheItem
        Public Property ProductTagID_CACHEITEM As CacheItem
        Public Property ProducerID_CACHEITEM As CacheItem
        Public Property RegionID_CACHEITEM As CacheItem
        Public Property ProductVarietyID_CACHEITEM As CacheItem
        Public Property ColourID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns as soon as one readable filter fails, so filters later in the sequence are not
        ''' inspected and keep their current items even if those are also stale. Combo boxes whose
        ''' permission type is anything other than Read are skipped entirely and never affect the
        ''' result.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            '===============================================================================================================================================================
            'NOTE: Always during the Page_Load, cache data can be null only for the first time load, but if the cache key has expired, then the form need to be reloaded too
            '      So because of that, it also needs to release the form and reset the cache data here to null.
            '===============================================================================================================================================================

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                ' Nothing means this list has no cached entry yet; returning False leaves the
                ' property Nothing so the caller reloads it.
                If LocationID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' VB's Or evaluates both operands, so CacheExists is called and ExpiryDateTime
                    ' is read even when one side has already decided the result. Expiry is
                    ' inclusive: an item expiring at 10:00 is invalid when checked at exactly
                    ' 10:00:00.
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) = False Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ' Clearing the stale item makes the next call fail at the Nothing check
                        ' without consulting the cache.
                        LocationID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            ' Same three-step test as the location filter, run against the product type cache.
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ProductTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ProductCategoryID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ProductCategoryID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ProductSubCategoryID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ProductSubCategoryID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ProductTagID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) = False Or ProductTagID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ProductTagID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ProducerID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False Or ProducerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ProducerID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.RegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If RegionID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.CacheExists(RegionID_CACHEITEM.CacheItemID) = False Or RegionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        RegionID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ProductVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ProductVarietyID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' The variety filter's entry is checked against the Variety cache, although
                    ' its property and combo box are named ProductVariety.
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheExists(ProductVarietyID_CACHEITEM.CacheItemID) = False Or ProductVarietyID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ProductVarietyID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If ColourID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) = False Or ColourID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                        ColourID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End If
            ' Reached only when every readable filter has a present, existing and unexpired cache
            ' entry; if no combo box has Read permission, this returns True without touching any
            ' property.
            Return True
        End Function

    End Module

End Namespace
