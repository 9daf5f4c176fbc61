' Holds the editor's single shared cache item. IsValid clears the item and returns False when the
' data layer no longer has it or it has expired.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace ProductPrice.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.ProductPrice.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
