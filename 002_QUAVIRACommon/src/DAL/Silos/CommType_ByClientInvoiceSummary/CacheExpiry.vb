' Declares an empty CacheExpiry class for this silo with no members.
Namespace DAL.Silos.CommType_ByClientInvoiceSummary

	Public Class CacheExpiry


	End Class

End Namespace
