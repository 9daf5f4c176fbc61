Imports QUAVIRA.Common.Helpers

Namespace DBUserPassword.Editor
	Module SCREENDATA

		Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Valid only while the user's cache entry still exists and has not expired.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then Return False
			If Not RENNONOR.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) _
					OrElse CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function

	End Module
End Namespace
