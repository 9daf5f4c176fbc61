' Tracks the cached list data behind the stock list's filter comboboxes and checks whether that
' data is still usable. Each property holds the CacheItem for one combobox. Because this is a
' module, every caller shares these items. IsValid checks only the comboboxes whose permission is
' Enabled. It clears a stale item and returns False at the first combobox whose item is missing,
' no longer in its data layer cache, or expired.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Framework

Namespace Stock_Manage.List


    Module FILTER_PANEL_DATA

#Region "Properties"


        ''' <summary>
        ''' Each property stays Nothing until it is assigned, and IsValid sets it back to Nothing
        ''' once it is found stale.
        ''' </summary>
        Public Property LocationID_CACHEITEM() As CacheItem


        Public Property StockLocationID_CACHEITEM() As CacheItem


        Public Property ProductTypeID_CACHEITEM() As CacheItem


        Public Property ProductCategoryID_CACHEITEM() As CacheItem


        Public Property ProductSubCategoryID_CACHEITEM() As CacheItem


        Public Property ProductTagID_CACHEITEM() As CacheItem

#End Region


#Region "Methods"


#Region "Validation"

        ''' <summary>
        ''' The checks run in a fixed order and stop at the first failure, so stale items further
        ''' down are not cleared by that call. A combobox that is not Enabled is skipped entirely,
        ''' so its item may be Nothing or expired and still pass.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                'Return false if it's nothing or if the cache data has expired
                If LocationID_CACHEITEM Is Nothing Then Return False
                ' OrElse skips the expiry check once the cache entry is found missing. Expiry uses
                ' <=, so an item with ExpiryDateTime 10:00:00 that is checked at exactly 10:00:00
                ' already counts as expired.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) = False OrElse
                    LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ' Clearing the item makes the next IsValid call fail at the Nothing check
                    ' instead of querying the cache again.
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.StockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                'Return false if it's nothing or if the cache data has expired
                If StockLocationID_CACHEITEM Is Nothing Then Return False
                ' Each combobox's item is checked against its own data layer class, so the
                ' CacheItemID is looked up only in the cache that matches that filter.
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID) = False OrElse
                    StockLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    StockLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                'Return false if it's nothing or if the cache data has expired
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) = False OrElse
                    ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                'Return false if it's nothing or if the cache data has expired
                If ProductCategoryID_CACHEITEM Is Nothing Then Return False
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) = False OrElse
                    ProductCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ProductCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                'Return false if it's nothing or if the cache data has expired
                If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) = False OrElse
                    ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ProductSubCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductTagIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                'Return false if it's nothing or if the cache data has expired
                If ProductTagID_CACHEITEM Is Nothing Then Return False
                If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductTag.CacheExists(ProductTagID_CACHEITEM.CacheItemID) = False OrElse
                    ProductTagID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                    ' The tag check comes last, so it runs only when every earlier Enabled
                    ' combobox passed.
                    ProductTagID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            ' This line is reached only when every Enabled combobox passed. If no combobox is
            ' Enabled, True is returned without checking any item.
            Return True

        End Function

#End Region

#End Region

    End Module


End Namespace
