' Keeps the editor's sales-order-line cache entry and its product-list cache entry in shared
' module state. IsValid reports whether both can still be used, and clears any entry it finds
' stale.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Helpers.RENNONOR.Security
Imports QUAVIRA.Common.Helpers.Security
Imports CS = CloudStreet.WinForms
Imports QUAVIRA.Main.Helpers.Reporting.ReportLD

Namespace SalesOrderLine_DutyPaid.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property ProductIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' A main entry that the data layer no longer has, or whose expiry is now or past, is set
        ' to Nothing, so later calls return False straight away.
        If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' The product cache is optional: when it is Nothing, a live main entry alone yields True.
        If ProductIDComboBox_CACHEITEM IsNot Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) Or ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function
End Module
End Namespace
