Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Sage_ExportErrorJournal
''' <summary>
''' Clears the cached lists that Sage_ExportErrorJournal changes, so the next read reloads them.
''' </summary>
Public Class CacheExpiry

    Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.Sage_ExportClientReceipt.CacheItemList.Clear()
        RENNONOR.DataLayer.Sage_ExportCustomer.CacheItemList.Clear()
        RENNONOR.DataLayer.Sage_ExportJournal.CacheItemList.Clear()
    End Sub

End Class
End Namespace
