Imports QUAVIRA.Common.DAL.Framework
Namespace DBUser_CurrentLocation.Editor
    Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property CurrentLocationIDComboBox_CACHEITEM As CacheItem
        ''' <summary>
        ''' Prevent repetitive db calls in the same data visit.
        ''' Whenever possible, data will be pulled from the cache.
        '''  If required data is not available, then new data is generated.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' Or does not short-circuit, so both conditions are always evaluated. A missing or
            ' expired entry is dropped, so the next visit rebuilds it.
            If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            ' A drop-down cache that was never filled leaves the data valid. Only one that no
            ' longer exists or has expired makes it invalid.
            If CurrentLocationIDComboBox_CACHEITEM Is Nothing Then
            ElseIf Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.CacheExists(CurrentLocationIDComboBox_CACHEITEM.CacheItemID) Or CurrentLocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CurrentLocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True

        End Function
    End Module
End Namespace
