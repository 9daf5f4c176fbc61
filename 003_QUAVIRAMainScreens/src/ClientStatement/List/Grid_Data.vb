Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ClientStatement.List
Module Grid_DATA

    ''' <summary>
    ''' Gets or sets the cache item for the grid.
    ''' </summary>
    Public Property CacheItem As CacheItem


    ''' <summary>
    ''' Checks if the cache is valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        ' A missing item reports invalid without changing any state.
        If CacheItem Is Nothing Then Return False

        ' An expiry equal to Date.Now counts as stale; clearing the item makes later calls fail at
        ' once until a new one is stored.
        If Not DataLayer.ClientStatement_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace
