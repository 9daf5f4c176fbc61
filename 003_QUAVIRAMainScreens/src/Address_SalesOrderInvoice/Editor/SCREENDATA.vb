' Holds one shared cache entry for the editor and checks whether it can still be used before
' callers rely on it.
Imports CloudStreet.WinForms.Interfaces


Namespace Address_SalesOrderInvoice.Editor

Friend Module SCREENDATA

	Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem = Nothing

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False

		If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Address_SalesOrderInvoice.CacheExists(CacheItem.CacheItemID) _
		   OrElse CacheItem.ExpiryDateTime <= Date.Now Then
			' Clearing the entry makes every later IsValid call return False at once, until a new
			' entry is assigned.
			CacheItem = Nothing
			Return False
		End If

		Return True
	End Function
End Module

End Namespace
