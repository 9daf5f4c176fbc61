Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.TwoFactorDevice_Overnight
''' <summary>
''' Clears the cached lists that TwoFactorDevice_Overnight changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.TwoFactorDevice.CacheItemList.Clear()
    End Sub

End Class
End Namespace
