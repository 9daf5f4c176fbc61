' Drops cached query results after a ClientStatement save or delete by emptying the whole list of
' the ClientStatement silo and four related silos, rather than only the entries for the changed
' ID.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientStatement
Public Class CacheExpiry

  Public Shared Sub ExpireSaveRelatedCache()
    RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Clears the same five lists as the save case.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
  End Sub

End Class
End Namespace
