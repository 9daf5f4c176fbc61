' Keeps, as module-level state, the cache item for the grid's own data plus optional cache items
' for its client price group, product type and product lookups. IsValid requires the grid item and
' checks each lookup item only when it is set. The first failure clears the failing property and
' returns False at once, so items later in the sequence are not examined in that call.
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Layouts
Imports Telerik.WinControls.Data
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI.Localization
Imports Telerik.WinControls.RadThreading
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Core.Structs
Imports CloudStreet.WinForms.Base.Screens
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Extensions

Namespace ClientPriceGroupPrice.Details

    Friend Module Grid_DATA

        ''' <summary>
        ''' Required: IsValid returns False while this is Nothing.
        ''' </summary>
        Public Property CacheItem() As CacheItem

        Public Property ClientPriceGroupID_CACHEITEM() As CacheItem
        Public Property ProductTypeID_CACHEITEM() As CacheItem
        Public Property ProductID_CACHEITEM() As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' An item whose ExpiryDateTime is one second in the past fails here even though
            ' CacheExists may still return True, and is discarded.
            If Not RENNONOR.DataLayer.ClientPriceGroupPrice.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            ' Here a lookup item that is Nothing is skipped rather than failing the check, unlike
            ' the filter panel's rule for VALUE-permission combo boxes.
            If ClientPriceGroupID_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.ClientPriceGroup.CacheExists(ClientPriceGroupID_CACHEITEM.CacheItemID) Or ClientPriceGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientPriceGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If ProductTypeID_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.ProductType_SimpleList.CacheExists(ProductTypeID_CACHEITEM.CacheItemID) Or ProductTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If ProductID_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductID_CACHEITEM.CacheItemID) Or ProductID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            ' Reached only when the grid item and every non-Nothing lookup item passed both tests.
            Return True
        End Function

    End Module

End Namespace
