' Shared hooks that the API's Save and Delete call from their Finally blocks.
Namespace DAL.Silos.DBWebCacheExpiry

Public Class CacheExpiry

	Public Shared Sub ExpireSaveRelatedCache()

	End Sub

	Public Shared Sub ExpireDeleteRelatedCache()

	End Sub

End Class

End Namespace
