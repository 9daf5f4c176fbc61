' Keeps one cache item shared across the whole module and checks that it is still usable.
Imports CloudStreet.WinForms

Namespace ClientPriceGroup.Editor
Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' An expiry equal to now already counts as expired. Either failure clears the item, so
        ' later calls stop at the null check.
        If Not Common.Helpers.RENNONOR.DataLayer.ClientPriceGroup.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function
End Module
End Namespace
