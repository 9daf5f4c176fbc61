Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace StockTake.Details
    ''' <summary>
    ''' Single cache item checked against the StockTake data layer.
    ''' </summary>
    Friend Module SCREENDATA

        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Valid only when the item exists, is still held by that data layer and expires later than
        ''' now. A stale item is cleared, so the next call fails at the Nothing test.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.StockTake.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
