' Holds the cached location list data for the grid and reports whether it is still usable,
' dropping it once it is stale.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace Location.List
Friend Module Grid_DATA

#Region " PROPERTIES "

    Public Property CacheItem As CacheItem
#End Region

#Region " METHODS "

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf Not RENNONOR.DataLayer.Location_List.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

#End Region

End Module
End Namespace
