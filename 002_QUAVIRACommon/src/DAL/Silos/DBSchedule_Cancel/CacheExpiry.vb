Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBSchedule_Cancel
''' <summary>
''' Clears the cached lists that DBSchedule_Cancel changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
    End Sub

End Class
End Namespace
