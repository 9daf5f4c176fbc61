Namespace DAL.Silos.Sage_ImportTransaction
Public Class CacheExpiry

	''' <summary>
	''' Called after every save, successful or not. No cache is cleared here.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()

        ' clear any audit caches

	End Sub

End Class
End Namespace
