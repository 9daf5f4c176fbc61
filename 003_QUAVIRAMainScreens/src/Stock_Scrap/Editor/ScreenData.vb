' Holds the current-stock row shared across the editor; IsValid clears it and returns False when
' it is missing, no longer cached, or expired.
Namespace Stock_Scrap.Editor
	Module SCREENDATA
		Property CacheItem As Common.DAL.Framework.CacheItem
#Region "Public Methods"

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing OrElse Not Common.Helpers.RENNONOR.DataLayer.Movement_CurrentStock_Editor.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function

#End Region


	End Module

End Namespace
