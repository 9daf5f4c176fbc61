' Keeps the editor's shared cache handles: the main stocktake item record and the product and
' stock location list caches that RefreshControls fills. IsValid checks the main cache first and
' then each list cache that is set. A handle whose cache no longer exists, or whose expiry time is
' now or earlier, is set to Nothing, and the check fails at once without looking at later handles.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace StockTakeItem.Editor

    Module SCREENDATA

        ' FUNCTIONS

        Public Function IsValid() As Boolean

            ' Fail if Main Screen Cache is Nothing
            If CacheItem Is Nothing Then Return False

            ' Check if Main Screen Cache is Expired or No Longer Exists
            If Not RENNONOR.DataLayer.StocktakeItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' ProductIDComboBox
            If ProductIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) Or ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProductIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' StockLocationIDComboBox
            If StockLocationIDComboBox_CACHEITEM IsNot Nothing Then
                If Not RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationIDComboBox_CACHEITEM.CacheItemID) Or StockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    StockLocationIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

        ' PROPERTIES

        Public Property CacheItem As CacheItem
        ''' <summary>
        ''' Nothing until RefreshControls fetches the list; IsValid passes over a list handle that
        ''' is Nothing instead of failing.
        ''' </summary>
        Public Property ProductIDComboBox_CACHEITEM As CacheItem
        Public Property StockLocationIDComboBox_CACHEITEM As CacheItem

    End Module

End Namespace
