' Clears the TillReconciliation and TillReconciliation_List caches after Add processing, dropping
' cached single and list results.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.TillReconciliation_Add

  Public Class CacheExpiry

#Region " ExpireProcessRelatedCache "
    Public Shared Sub ExpireProcessRelatedCache()
      RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
      RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()
    End Sub
#End Region

  End Class

End Namespace
