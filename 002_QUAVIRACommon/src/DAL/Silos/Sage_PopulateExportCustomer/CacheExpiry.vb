' After each customer Execute, successful or not, sends the Sage_ExportCustomer and
' Sage_RecordCount cache lists to the Clear helper.
Namespace DAL.Silos.Sage_PopulateExportCustomer
Public Class CacheExpiry

	Public Shared Sub ExpireProcessRelatedCache()

        ' clear any audit caches
        QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportCustomer.CacheItemList)
        QUAVIRA.Common.DAL.Helpers.Extensions.Clear(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_RecordCount.CacheItemList)

    End Sub

End Class
End Namespace
