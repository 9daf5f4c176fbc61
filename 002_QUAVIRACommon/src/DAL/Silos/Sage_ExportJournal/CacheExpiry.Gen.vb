' Has no members, so no cache lists are cleared through it.
Namespace DAL.Silos.Sage_ExportJournal
	Public Class CacheExpiry
	End Class
End Namespace
