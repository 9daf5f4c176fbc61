Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientStatement_Generate
''' <summary>
''' Holds no state of its own; its one shared method only empties cache lists kept by the client
''' statement data-layer classes.
''' </summary>
Public Class CacheExpiry

    ' CacheExpireStatement  ExpireProcessRelatedCache
    Public Shared Sub ExpireProcessRelatedCache()
        ' Empties the statement, email list, list, receipt and sales order cache lists together in
        ' one call.
        Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
    End Sub

End Class
End Namespace
