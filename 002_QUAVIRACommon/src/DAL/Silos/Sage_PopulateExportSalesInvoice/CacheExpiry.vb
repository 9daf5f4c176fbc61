' Passes the Sage_ExportSalesInvoice and Sage_RecordCount cache lists to the Clear helper after
' every sales invoice Execute, whether it succeeded or failed.
Namespace DAL.Silos.Sage_PopulateExportSalesInvoice
Public Class CacheExpiry

	Public Shared Sub ExpireProcessRelatedCache()

        ' clear any audit caches
        QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSalesInvoice.CacheItemList)
        QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_RecordCount.CacheItemList)

    End Sub

End Class
End Namespace
