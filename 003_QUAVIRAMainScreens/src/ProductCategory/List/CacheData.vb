' Tracks whether the cached data behind the product category list grid and its filter panel can
' still be used. Each check drops a reference to a cache item that has expired or that the data
' layer no longer holds, so the caller must load the data again and set a fresh item before the
' next check passes.
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ProductCategory.List

    Module Grid_DATA

        Public Property CacheItem As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when the grid's item is set, still held by the data layer and
        ''' unexpired. The product type item is optional and is checked only when it has been set.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                ' An expiry time equal to the current time counts as expired.
                If Not RENNONOR.DataLayer.ProductCategory.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    If ProductTypeID_CACHEITEM IsNot Nothing Then
                        If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                            ProductTypeID_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    Return True
                End If
            End If
        End Function

    End Module

    Module FILTER_PANEL_DATA

        Public Property ProductTypeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The product type cache matters only when the filter combo box is editable. For any other
        ''' permission the check returns True.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
