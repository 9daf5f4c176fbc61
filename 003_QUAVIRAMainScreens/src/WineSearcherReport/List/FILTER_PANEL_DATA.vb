Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common

Namespace WineSearcherReport.List

    ''' <summary>
    ''' Each cache item here is kept in a module-level property, so it survives between calls.
    ''' IsValid reads these items and sets any stale one back to Nothing.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Nothing means no cached list is held for the product type combo box. It is also the
        ''' value IsValid writes back once the cached list is found missing or past its expiry time.
        ''' </summary>
        Public Property ProductTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductSubCategoryID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProducerID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property LocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property StockTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

        ' Only combo boxes with Read permission have their cache checked.
        Public Function IsValid(ByVal fields As Fields) As Boolean

            ' The checks run in a fixed order and return at the first failure. If an earlier combo
            ' box fails, the items for later combo boxes are not examined or cleared in that call.
            ' A combo box whose permission is anything other than Read is skipped, so a Nothing
            ' item for it cannot make the result False.
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                ' This uses Or, not OrElse, so CacheExists is always called even when the expiry
                ' has already passed. Expiry is inclusive: with ExpiryDateTime at 10:00 and Now at
                ' 10:00, the item counts as stale.
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) _
                Or Now >= ProductTypeID_CACHEITEM.ExpiryDateTime Then

                    ' Clearing the item means the next call fails at the Nothing check without
                    ' asking the data layer again.
                    ProductTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ProductCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ProductCategoryID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.CacheExists(ProductCategoryID_CACHEITEM.CacheItemID) _
                Or Now >= ProductCategoryID_CACHEITEM.ExpiryDateTime Then

                    ProductCategoryID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ProductSubCategoryIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ProductSubCategoryID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSubCategory.CacheExists(ProductSubCategoryID_CACHEITEM.CacheItemID) _
                Or Now >= ProductSubCategoryID_CACHEITEM.ExpiryDateTime Then

                    ProductSubCategoryID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.ProducerIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If ProducerID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Producer_List.CacheExists(ProducerID_CACHEITEM.CacheItemID) _
                Or Now >= ProducerID_CACHEITEM.ExpiryDateTime Then

                    ProducerID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) _
                Or Now >= LocationID_CACHEITEM.ExpiryDateTime Then

                    LocationID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                If StockTypeID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) _
                Or Now >= StockTypeID_CACHEITEM.ExpiryDateTime Then

                    StockTypeID_CACHEITEM = Nothing

                    Return False
                End If
            End If

            ' The result is True when every Read-permission combo box holds a live item. It is
            ' also True when no combo box has Read permission.
            Return True
        End Function

    End Module

End Namespace
