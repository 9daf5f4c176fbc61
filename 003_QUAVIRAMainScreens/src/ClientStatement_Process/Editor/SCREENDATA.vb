' Keeps one module-wide CacheItem for the editor; IsValid reports False when the item is absent,
' when its cache no longer exists or when it has expired, and clears it in the latter two cases.
Imports QUAVIRA.Common.DAL.Framework

Namespace ClientStatement_Process.Editor
Module SCREENDATA

#Region "Properties..."
Public Property CacheItem As CacheItem

#End Region

#Region "Common Methods..."
Public Function IsValid() As Boolean
	If CacheItem Is Nothing Then Return False
	'...exists
	If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheExists(CacheItem.CacheItemID) _
			Or CacheItem.ExpiryDateTime <= Now Then 'expired
				CacheItem = Nothing
				Return False
	End If
	IsValid = True
End Function
#End Region

End Module
End Namespace
