' Clears the pick-list-item cache on RENNONOR.DataLayer.PickListItem so later Get calls re-query.
Option Explicit On

Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PickListItem
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
    RENNONOR.DataLayer.PickListItem.CacheItemList.Clear()
    End Sub

End Class
End Namespace
