' Holds the cache item for the stock movement grid data and checks that it still exists in the
' data layer's Movement cache and has not expired. It clears the item when stale, so later checks
' fail without asking the cache again.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Stock_Movement.List
    Friend Module Grid_DATA

#Region " CacheItem - the ID of the data in the datalayer cache."

        Public Property CacheItem As CacheItem

#End Region

#Region " Status - returns whether the data in the datalayer sesion cache is fresh and valid"

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If Not RENNONOR.DataLayer.Movement.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

#End Region

    End Module

End Namespace
