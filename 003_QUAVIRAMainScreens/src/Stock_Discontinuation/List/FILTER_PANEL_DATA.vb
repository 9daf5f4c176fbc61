' Holds seven shared cache handles, one for the lookup list behind each filter combo box, and
' checks whether those lists can still be used. IsValid works through the filters in a fixed
' order: type, category, subcategory, producer, region, variety and colour. It looks only at
' filters whose combo box currently has ReadWrite permission. Each of those needs a set cache item
' that its data-layer class still reports as existing and whose expiry is still in the future. The
' first failure returns False, and if the item was stale it is cleared, so callers must reload it
' before it can pass again.
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports CloudStreet.WinForms.Security

Namespace Stock_Discontinuation.List
    Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Nothing here means the list was never cached or IsValid discarded it; the other six
        ''' properties follow the same rule for their own filters.
        ''' </summary>
        Public Property ProductTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property FilterRegionID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductVarietyID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ColourID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Stops at the first failing filter, so later filters are not checked in that call and any
        ''' stale items they hold stay set until a later call reaches them.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'Product Type Filter

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                ' An unset item fails without any reset, since there is nothing to clear.
                If ProductTypeID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Fails if the data layer no longer knows the item's ID or if expiry is at or
                ' before the current time; for example, an expiry of 10:00 checked at exactly
                ' 10:00 counts as expired.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False OrElse ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Product Category Filter

            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If ProductCategoryID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Same two-part test as the type filter, but the existence check goes to the
                ' ProductCategory data class rather than a simple-list class.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False OrElse ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    ProductCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Product SubCategory Filter

            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If ProductSubCategoryID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False OrElse ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    ProductSubCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Producer Filter

            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If ProducerID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Producer lookups are checked against Producer_List's cache, matched to the
                ' producer combo box's permission.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False OrElse ProducerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    ProducerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Region Filter

            If fields.FilterRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If FilterRegionID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' The region filter's item is named FilterRegionID_CACHEITEM, and its existence
                ' check uses Region_SimpleList.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Region_SimpleList.CacheExists(FilterRegionID_CACHEITEM.CacheItemID) = False OrElse FilterRegionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    FilterRegionID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Variety Filter

            If fields.ProductVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If ProductVarietyID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheExists(ProductVarietyID_CACHEITEM.CacheItemID) = False OrElse ProductVarietyID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    ProductVarietyID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Colour Filter

            If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                If ColourID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Colour is the last filter checked, so a stale colour item is only cleared once
                ' all six earlier ReadWrite filters have passed.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) = False OrElse ColourID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    'something is wrong with the cache so reset everything
                    ColourID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Also reached when no combo box has ReadWrite permission, in which case no cache item
            ' is inspected at all.
            Return True
        End Function

    End Module
End Namespace
