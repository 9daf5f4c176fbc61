Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer

Namespace SalesOrderLine_Pending.List
''' <summary>
''' The four properties are module members, so they are shared by every caller and keep their cache
''' items between calls to IsValid.
''' </summary>
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Each property holds one filter combo box's cache item. IsValid sets a property to Nothing
    ''' when its cache entry is gone or expired, so that property must be set again before that
    ''' filter can pass.
    ''' </summary>
    Public Property StockTypeID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property DispatchLocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property SaleByUID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property SaleLocationID_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Each filter's cache is checked only when its combo box has Use permission. Filters without
    ''' that permission never make the panel invalid.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        ' Filters are checked in a fixed order: stock type, dispatch location, sale by, then sale
        ' location. The first failing filter returns False, so stale items in later filters stay
        ' set until a call reaches them.
        If fields.StockTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Use Then
            ' Returning early here keeps the next line from reading CacheItemID from Nothing.
            If StockTypeID_CACHEITEM Is Nothing Then Return False
            ' An expiry equal to Date.Now counts as expired. Clearing the stale item makes later
            ' calls return False straight away.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockType.CacheExists(StockTypeID_CACHEITEM.CacheItemID) = False OrElse StockTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.DispatchLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Use Then
            If DispatchLocationID_CACHEITEM Is Nothing Then Return False
            ' Dispatch location is checked against Location_ByStockType, while sale location uses
            ' Location_SimpleList, so the two location filters expire independently.
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_ByStockType.CacheExists(DispatchLocationID_CACHEITEM.CacheItemID) = False OrElse DispatchLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                DispatchLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.SaleByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Use Then
            If SaleByUID_CACHEITEM Is Nothing Then Return False
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(SaleByUID_CACHEITEM.CacheItemID) = False OrElse SaleByUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SaleByUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Example: with stock type, dispatch location and sale by valid but this item expired,
        ' only SaleLocationID_CACHEITEM is cleared before False is returned.
        If fields.SaleLocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Use Then
            If SaleLocationID_CACHEITEM Is Nothing Then Return False
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(SaleLocationID_CACHEITEM.CacheItemID) = False OrElse SaleLocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                SaleLocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' Also reached when no filter combo box has Use permission.
        Return True
    End Function

End Module
End Namespace
