Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.DBSchedule_Immediate
''' <summary>
''' Clears the cached lists that DBSchedule_Immediate changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
    End Sub

End Class
End Namespace
