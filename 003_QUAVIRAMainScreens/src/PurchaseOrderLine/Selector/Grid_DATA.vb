' Reports whether the grid's cached search result can still be used. It drops the cache reference
' once the result has gone.
Namespace PurchaseOrderLine.Selector

#Region " Grid "

    Friend Module Grid_DATA

        Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            ' Check we have cache item
            If CacheItem Is Nothing Then Return False

            ' check cache exists and hasn't expired
            If QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_Search.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then

                ' Clearing the reference means the next call returns False at the Nothing check,
                ' without asking the data layer again.
                CacheItem = Nothing
                Return False

            End If

            Return True

        End Function

    End Module

#End Region

End Namespace
