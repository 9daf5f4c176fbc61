' Clears the TillReconciliation and TillReconciliation_List caches reached through
' RENNONOR.DataLayer.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.TillReconciliation

  Public Class CacheExpiry

#Region " ExpireSaveRelatedCache "
    Public Shared Sub ExpireSaveRelatedCache()      ' Set
      RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
    End Sub
#End Region
#Region " ExpireDeleteRelatedCache "
    ''' <summary>
    ''' Same two lists as for a save, so a delete invalidates single-record and list results alike.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()      ' Delete
      RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
    End Sub
#End Region

  End Class

End Namespace
