Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_ShortQty.List
    ''' <summary>
    ''' Module-level state is shared by every use of the screen within the process: there is one
    ''' cache item per lookup combo box on the filter panel, and IsValid checks each against its own
    ''' data-layer cache.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' Each property stays Nothing until it is set elsewhere, and IsValid resets one to Nothing
        ''' when its cache is gone or expired.
        ''' </summary>
        Public Property AccountManagerUID_CACHEITEM As CacheItem
        Public Property FilterOrderStatusID_CACHEITEM As CacheItem
        Public Property ProducerID_CACHEITEM As CacheItem
        Public Property ProductCategoryID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property StockTypeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns True only when every combo box with Full permission has a live cache item;
        ''' combos at any other permission are skipped entirely. Checks run in a fixed order and
        ''' stop at the first failure, so items after it are neither checked nor cleared in that
        ''' call.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            If fields.AccountManagerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If AccountManagerUID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides, so expiry is read even when the cache is missing. The
                ' <= means an item whose ExpiryDateTime equals the current time already counts as
                ' expired; for example, expiry 10:00:00 checked at 10:00:00 fails.
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUID_CACHEITEM.CacheItemID) Or AccountManagerUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Dropping the stale item makes later calls fail at the Nothing check until a
                    ' fresh item is assigned.
                    AccountManagerUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.FilterOrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If FilterOrderStatusID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.SalesOrderStatus.CacheExists(FilterOrderStatusID_CACHEITEM.CacheItemID) Or FilterOrderStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    FilterOrderStatusID_CACHEITEM = Nothing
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

            If fields.ProductTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If ProductTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If StockTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) Or StockTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    StockTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached when no Full-permission combo failed, including when none of the six is at
            ' Full.
            Return True

        End Function

    End Module
End Namespace
