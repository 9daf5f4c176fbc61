' Run by Execute after its stored procedure call, failed or not, emptying the supplier invoice
' export and record-count caches.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Sage_ExportErrorSupplierInvoice
	Public Class CacheExpiry
		Public Shared Sub ExpireProcessRelatedCache()
			RENNONOR.DataLayer.Sage_ExportSupplierInvoice.CacheItemList.Clear()
			RENNONOR.DataLayer.Sage_RecordCount.CacheItemList.Clear()
		End Sub

	End Class
End Namespace
