' Keeps module-level cache entries for the add-stock editor and its three drop-down lists, shared
' by every use of this module, and checks whether they are still usable. IsValid requires the main
' entry and checks each list entry only when it is present. Whichever entry fails is cleared to
' Nothing before False is returned.
Namespace Stock_Add.Editor

Module SCREENDATA


    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property LocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property ProductIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem
    Public Property StockLocationIDComboBox_CACHEITEM As QUAVIRA.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or evaluates both sides, so CacheExists runs even for an entry already past its expiry.
        ' An expiry exactly equal to Date.Now counts as expired.
        If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' A list entry left as Nothing passes. Checks stop at the first failure, so if the product
        ' entry fails, the stock location entry is neither checked nor cleared.
        If Not LocationIDComboBox_CACHEITEM Is Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not ProductIDComboBox_CACHEITEM Is Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.CacheExists(ProductIDComboBox_CACHEITEM.CacheItemID) Or ProductIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProductIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not StockLocationIDComboBox_CACHEITEM Is Nothing Then
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockLocation.CacheExists(StockLocationIDComboBox_CACHEITEM.CacheItemID) Or StockLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If


        Return True

    End Function


End Module

End Namespace
