' Empties the cache lists of five client statement silos on RENNONOR.DataLayer, so none can return
' results cached before the notes procedure ran.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientStatement_Notes
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache
        RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear
        RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear

	End Sub
       
End Class
End Namespace
