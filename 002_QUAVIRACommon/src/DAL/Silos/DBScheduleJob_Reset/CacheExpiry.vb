Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBScheduleJob_Reset
''' <summary>
''' Clears the cached lists that DBScheduleJob_Reset changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob_IsBlackOutTime.CacheItemList.Clear()
    End Sub

End Class
End Namespace
