Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_ShortQty.List
    Friend Module Grid_DATA

        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Same rule as the filter panel check, for the grid's single cache item: it returns False
        ''' when the item is unset, missing from the SalesOrderLine_ShortQty cache or expired, and
        ''' clears it in the last two cases.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
