' Keeps one cache-item reference for each lookup list behind a product-list filter combo box, and
' IsValid says whether all of them can still be used. For each combo box whose permission is
' Visible, IsValid fails if its item is unset, if the data layer no longer holds that cache entry,
' or if the item's expiry time has passed. A stale item is cleared as well. Combo boxes that are
' not visible are skipped entirely. The checks run in a fixed order and stop at the first failure,
' so a later stale item is not cleared in that same call.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Security

Namespace ProductList.Details

    Friend Module FILTER_PANEL_DATA

        ' Cache Items for lookup data
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProductCategoryID_CACHEITEM As CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As CacheItem
        Public Property ProducerID_CACHEITEM As CacheItem
        ''' <summary>
        ''' The search-region item is checked against the Region_SimpleList cache, not a list named
        ''' after search regions.
        ''' </summary>
        Public Property SearchRegionID_CACHEITEM As CacheItem
        Public Property ProductTagID_CACHEITEM As CacheItem
        ''' <summary>
        ''' The product-variety item is checked against the Variety cache.
        ''' </summary>
        Public Property ProductVarietyID_CACHEITEM As CacheItem
        Public Property ColourID_CACHEITEM As CacheItem
        Public Property ExciseCodeID_CACHEITEM As CacheItem


        ''' <summary>
        ''' Fields is read only for each combo box's permission, and the result is True only if
        ''' every visible combo box's item passes. Any failure returns at once.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            'NOTE: Only check if the cache exists when the control is visible 

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                ' An unset item counts as invalid without asking the data layer. This includes an
                ' item cleared by an earlier failing call.
                If ProductTypeID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                ' Or does not short-circuit, so CacheExists is called even when the item has
                ' already expired. An expiry equal to the current time counts as expired: an
                ' expiry of 10:00:00 checked at exactly 10:00:00 fails.
                If RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' Clearing the stale item makes the next call fail at the Nothing check
                    ' without asking the data layer again.
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' The same three-step test repeats for each remaining list, each against its own
            ' data-layer cache.
            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProductCategoryID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProductSubCategoryID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductSubCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProducerID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) = False Or ProducerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProducerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.SearchRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If SearchRegionID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.Region_SimpleList.CacheExists(SearchRegionID_CACHEITEM.CacheItemID) = False Or SearchRegionID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SearchRegionID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProductTagID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) = False Or ProductTagID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTagID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductVarietyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProductVarietyID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.Variety.CacheExists(ProductVarietyID_CACHEITEM.CacheItemID) = False Or ProductVarietyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductVarietyID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ColourIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ColourID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.Colour.CacheExists(ColourID_CACHEITEM.CacheItemID) = False Or ColourID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ColourID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' The excise-code check is the last one. A failure in any earlier block means this one
            ' is not reached.
            If fields.ExciseCodeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ExciseCodeID_CACHEITEM Is Nothing = True Then
                    Return False
                End If

                If RENNONOR.DataLayer.ExciseCode.CacheExists(ExciseCodeID_CACHEITEM.CacheItemID) = False Or ExciseCodeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ExciseCodeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when each visible combo box's item passed. If no combo box is visible,
            ' this returns True without touching any cache.
            Return True

        End Function


    End Module

End Namespace
