' Run by Execute after its stored procedure call, failed or not, emptying the supplier export and
' record-count caches.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Sage_ExportErrorSupplier
	Public Class CacheExpiry
		Public Shared Sub ExpireProcessRelatedCache()
			RENNONOR.DataLayer.Sage_ExportSupplier.CacheItemList.Clear()
			RENNONOR.DataLayer.Sage_RecordCount.CacheItemList.Clear()
		End Sub

	End Class
End Namespace
