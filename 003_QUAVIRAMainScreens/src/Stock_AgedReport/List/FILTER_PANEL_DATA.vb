Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Stock_AgedReport.List
    ''' <summary>
    ''' Shared cache handles for the four filter combo boxes; because this is a module, each
    ''' property holds one value for the whole application, not one per screen.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each property pairs with one filter combo box below, and IsValid reads it and clears it
        ''' when it goes stale.
        ''' </summary>
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property ProducerID_CACHEITEM As CacheItem
        Public Property ProductCategoryID_CACHEITEM As CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when every combo box whose permission is Full has a cache item that
        ''' still exists in its data layer cache and has not expired. Combo boxes at any other
        ''' permission are skipped. Checks run in the fixed order type, producer, category,
        ''' subcategory and stop at the first failure, so later items are not looked at.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                ' Expiry uses <=, so an item expiring at 10:00 is already stale at 10:00; clearing
                ' it makes later calls fail at the Nothing check until a new item is assigned.
                If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If ProducerID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) Or ProducerID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProducerID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If ProductCategoryID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) Or ProductCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) Or ProductSubCategoryID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductSubCategoryID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module
End Namespace
