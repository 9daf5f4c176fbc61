Namespace Address_SalesOrderDelivery.Editor
''' <summary>
''' Holds screen data within editor cache
''' </summary>
Friend Module SCREENDATA

    ''' <summary>
    ''' Identifies the cache entry for the screen data if there is one
    ''' </summary>
    Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Verify that this instance of the screen data is valid
    ''' </summary>
    ''' <returns>true if the screen data is valid</returns>
    Public Function IsValid() As Boolean

        'If the cache item does not indicate a valid cache item
        If CacheItem Is Nothing Then Return False

        'If the cache item does not exist or has been expired out
        If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderDelivery.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            'Clear possible existing reference and return
            CacheItem = Nothing
            ' Clearing the reference makes later calls fail at the Nothing check without querying
            ' the data layer again. Or does not short-circuit, so CacheExists runs even when the
            ' expiry has passed.
            Return False
        End If

        Return True
    End Function
End Module
End Namespace
