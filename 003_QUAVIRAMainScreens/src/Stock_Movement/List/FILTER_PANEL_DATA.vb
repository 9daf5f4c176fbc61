' Tracks which data layer session cache entries hold the lookup data for the six filter combo
' boxes of the stock movement list, and decides whether that cached data can still be reused. Each
' filter has its own CacheItem property at module level, so every caller in the process shares the
' same values. IsValid reads these properties together with the permissions of the matching combo
' boxes on the Fields it is given. It clears any item it finds stale, so the next check fails at
' once.
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Stock_Movement.List
    Friend Module FILTER_PANEL_DATA

#Region " CacheItems - the ID's of the data in the datalayer cache."

        ''' <summary>
        ''' Nothing means no cached list is known for the location filter; IsValid also sets it back
        ''' to Nothing once its cache entry is gone or expired.
        ''' </summary>
        Public Property LocationID_CACHEITEM As CacheItem
        Public Property StockLocationID_CACHEITEM As CacheItem
        Public Property ProductTypeID_CACHEITEM As CacheItem
        Public Property MovementTypeID_CACHEITEM As CacheItem
        Public Property StockTypeID_CACHEITEM As CacheItem
        Public Property AddedByUID_CACHEITEM As CacheItem

#End Region

#Region " Status - returns whether the data in the datalayer sesion cache is fresh and valid"

        ''' <summary>
        ''' Returns True only when every filter whose combo box has Full permission has a cache item
        ''' that still exists in its data layer cache and has not expired. Combo boxes with any
        ''' other permission are not checked. Checking stops at the first failure, so the filters
        ''' after it are left untouched.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If LocationID_CACHEITEM Is Nothing Then Return False
                ' Or evaluates both sides, so the expiry is read even when the entry is missing,
                ' which is possible because the item is known to be non-null here. An expiry equal
                ' to now, such as 10:00 checked at 10:00, counts as expired.
                If Not RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    LocationID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.StockLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If StockLocationID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationID_CACHEITEM.CacheItemID) Or StockLocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    StockLocationID_CACHEITEM = Nothing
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

            If fields.MovementTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If MovementTypeID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.MovementType.CacheExists(MovementTypeID_CACHEITEM.CacheItemID) Or MovementTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    MovementTypeID_CACHEITEM = Nothing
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

            If fields.AddedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                If AddedByUID_CACHEITEM Is Nothing Then Return False
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AddedByUID_CACHEITEM.CacheItemID) Or AddedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    AddedByUID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

#End Region


    End Module

End Namespace
