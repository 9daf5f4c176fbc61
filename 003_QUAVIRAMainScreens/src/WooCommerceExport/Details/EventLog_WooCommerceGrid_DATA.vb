Imports QUAVIRA.Common

Namespace WooCommerceExport.Details

    Friend Module EventLog_WooCommerceGrid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns False when no item is cached. If the data layer no longer has the item, or Now
        ''' has reached ExpiryDateTime (an expiry of 10:00 is already stale at 10:00), it drops the
        ''' item first.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.EventLog_WooCommerce.CacheExists(CacheItem.CacheItemID) Or Now >= CacheItem.ExpiryDateTime Then

                CacheItem = Nothing

                Return False
            End If


            Return True
        End Function

    End Module

End Namespace
