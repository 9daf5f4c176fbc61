' Holds cached lookup data for the purchase order list screen: one cache entry for the grid and
' one for each filter combo box. Each entry is a module-level CacheItem shared across the project.
' Both IsValid methods treat an entry as usable only when three things hold: it is set, its
' CacheItemID still exists in its data layer cache, and its ExpiryDateTime is later than now. A
' stale entry is set to Nothing, so the entry stays invalid until a new CacheItem is stored.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace PurchaseOrder.List
    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem


        ''' <summary>
        ''' Checks if cache items exists and not expired
        ''' </summary>
        ''' <returns></returns>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            ' VB Or does not short-circuit, so CacheExists is called and ExpiryDateTime is read
            ' even when the other side is already true. An expiry equal to DateTime.Now counts as
            ' stale because the test is <=.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheExists(CacheItem.CacheItemID) Or
                    CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    Friend Module FILTER_PANEL_DATA

#Region " CACHE ITEMS "

        ''' <summary>
        ''' IsValid pairs each entry with a data layer cache: delivery location with
        ''' Location_SimpleList, purchase-by with DBUser_SimpleList, and the rest with the helper of
        ''' the matching name.
        ''' </summary>
        Public Property DeliveryLocationID_CACHEITEM As CacheItem

        Public Property CurrencyID_CACHEITEM As CacheItem

        Public Property PurchaseByUID_CACHEITEM As CacheItem

        Public Property FilterStockTypeID_CACHEITEM As CacheItem

        Public Property FilterOrderStatusID_CACHEITEM As CacheItem

#End Region

        ''' <summary>
        ''' Returns True when every filter combo whose current permission type is exactly Read has a
        ''' live entry; combos with any other permission are skipped, so their entries may be
        ''' Nothing. Checks run in a fixed order and stop at the first failure. For example, if the
        ''' currency entry has expired, it is cleared and False is returned without examining the
        ''' purchase-by, stock type or order status entries.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            If fields.DeliveryLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If DeliveryLocationID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(DeliveryLocationID_CACHEITEM.CacheItemID) Or
                        DeliveryLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Only the failing entry is cleared; on the next call this block returns False
                    ' at the Nothing check without querying the cache.
                    DeliveryLocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.CurrencyIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If CurrencyID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or
                        CurrencyID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CurrencyID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            If fields.PurchaseByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then
                If PurchaseByUID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(PurchaseByUID_CACHEITEM.CacheItemID) Or
                        PurchaseByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    PurchaseByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.FilterStockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then

                If FilterStockTypeID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(FilterStockTypeID_CACHEITEM.CacheItemID) Or
                        FilterStockTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FilterStockTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.FilterOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Read Then

                If FilterOrderStatusID_CACHEITEM Is Nothing Then Return False
                If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderStatus.CacheExists(FilterOrderStatusID_CACHEITEM.CacheItemID) Or
                        FilterOrderStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FilterOrderStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module


End Namespace
