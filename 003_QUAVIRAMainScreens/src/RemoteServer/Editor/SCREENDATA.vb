Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace RemoteServer.Editor
Module SCREENDATA

    ''' <summary>
    ''' The remote server being edited, and the server types of the type combo.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property ServerTypeIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not DataLayer.RemoteServer.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
