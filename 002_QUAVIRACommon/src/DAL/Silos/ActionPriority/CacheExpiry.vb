' Declares an empty class with no members or behaviour.
Namespace DAL.Silos.ActionPriority
	Public Class CacheExpiry
	End Class
End Namespace
