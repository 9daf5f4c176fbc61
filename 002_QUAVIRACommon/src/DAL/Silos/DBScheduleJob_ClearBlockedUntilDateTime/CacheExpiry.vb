Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime
''' <summary>
''' Clears the cached lists that DBScheduleJob_ClearBlockedUntilDateTime changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub

End Class
End Namespace
