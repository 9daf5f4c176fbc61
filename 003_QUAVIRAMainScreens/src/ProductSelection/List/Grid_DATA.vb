Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace ProductSelection.List
Module Grid_DATA

    ''' <summary>
    ''' Gets or sets the cache item for the grid.
    ''' </summary>
    Public Property CacheItem As CacheItem


    ''' <summary>
    ''' Checks if the cache is valid.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not DataLayer.ProductSelection.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
