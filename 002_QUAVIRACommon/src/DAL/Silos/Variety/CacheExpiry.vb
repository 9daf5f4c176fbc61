' Empties the Movement_WineSearcherReport, SalesOrder_TastingNotes and Variety cache lists on
' RENNONOR.DataLayer after a Variety write. API.Save calls ExpireSaveRelatedCache and API.Delete
' calls ExpireDeleteRelatedCache, and both clear the same three lists.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Variety
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_TastingNotes.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.CacheItemList.Clear()
    End Sub
End Class
End Namespace
